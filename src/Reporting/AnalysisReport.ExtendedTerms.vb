' Writes a report section that shows, for each term and for the intercept, fitted-model and
' saturated-model rows, the degrees of freedom, the log-likelihood and a likelihood-based share
' with its complements. WriteExtendedTerms walks the rows, fills the shared _rowValues buffer for
' each row and sends it to ReportPrinter, with Lag counting rows since the last header so that
' WriteHeader runs at each page start. BuildRulers prints a title block and a three-line column
' caption whose wording and column count depend on Parameters2.ModelType. Both methods write
' through the same HeTestKind target.
Namespace Reporting
Partial Friend NotInheritable Class AnalysisReport

    Private Sub WriteExtendedTerms()
        Call ReportPrinter.AddSectionEntry(37, 37, Segment, Sections)
        ' The width grows by one for each term, so seven terms give 14.
        ReportSettings.PageLayout.OutputWidth = 7 + Parameters2.ReportData.NumTerms
        ' Lag at zero means the next row starts a page and needs a header first.
        Lag = 0

        HeTestKind.FirstSectionTitle = 1
        ' Loops NumTerms + 2 times: one pass per term slot, then a fitted-model row at NumTerms +
        ' 1 and a saturated-model row at NumTerms + 2.
        For Margin = 1 To Parameters2.ReportData.NumTerms + 2
            If Lag = 0 Then
                Call WriteHeader()
            End If
            Lag = Lag + 1
            ' Reallocating clears every cell each pass, so cells a branch never sets print empty.
            ' The intercept row leaves cells 5 and 6 blank, and the saturated row leaves cell 5
            ' blank. Index 0 is never used.
            ReDim _rowValues(6)
            ' When an intercept is present, slot 1 is the intercept row. Without an intercept,
            ' slot 1 falls through to the ordinary term branch.
            If Margin = 1 And Parameters2.ReportData.Intercept = 1 Then
                ' Degrees of freedom are the term's DF times one less than the group count. For
                ' example, 2 DF with 4 groups gives 6.
                Threshold = Parameters2.ReportData.Terms(Margin).NumDF * (Parameters2.GroupCount - 1)
                _rowValues(1) = StringTable.GetString(352854)
                _rowValues(2) = Threshold
                _rowValues(3) = ValueFormatter.FormatValue(Parameters2.InterceptLogLike, HeaderText)
                _rowValues(4) = ValueFormatter.FormatValue(0.0#, SubtitleText)
            ElseIf Margin = Parameters2.ReportData.NumTerms + 2 Then
                _rowValues(1) = StringTable.GetString(1113313)
                ' For the saturated row, degrees of freedom are observations times (groups − 1).
                ' For example, 50 observations and 3 groups give 100.
                Threshold = Parameters2.Nobs * (Parameters2.GroupCount - 1)
                _rowValues(2) = Threshold
                _rowValues(3) = ValueFormatter.FormatValue(Parameters2.PerfectLogLike, HeaderText)
                _rowValues(4) = ValueFormatter.FormatValue(1.0#, SubtitleText)
                _rowValues(6) = ValueFormatter.FormatValue(0.0#, SubtitleText)
            ElseIf Margin = Parameters2.ReportData.NumTerms + 1 Then
                _rowValues(1) = StringTable.GetString(951032)
                ' For the model row, the (groups − 1) reference parameters are taken out of the
                ' submodel's parameter count.
                Threshold = _subModel.NumBs - (Parameters2.GroupCount - 1.0#)
                _rowValues(2) = Threshold
                _rowValues(3) = ValueFormatter.FormatValue(Parameters2.ModelLogLike, HeaderText)
                _rowValues(4) = ValueFormatter.FormatValue(Parameters2.ModelRSquared, SubtitleText)
                _rowValues(5) = ValueFormatter.FormatValue(0.0#, SubtitleText)
                _rowValues(6) = ValueFormatter.FormatValue(1 - Parameters2.ModelRSquared, SubtitleText)
            Else
                Threshold = Parameters2.ReportData.Terms(Margin).NumDF * (Parameters2.GroupCount - 1.0#)
                _rowValues(1) = Parameters2.ReportData.Terms(Margin).NameCase
                _rowValues(2) = Threshold
                _rowValues(3) = ValueFormatter.FormatValue(Parameters2.ReportData.Terms(Margin).LogLike, HeaderText)
                ' The share is reported only when the term improves on the intercept
                ' log-likelihood. Otherwise it is zero.
                If Parameters2.InterceptLogLike < Parameters2.ReportData.Terms(Margin).LogLike Then
                    ' Lambda is the term's gain over the intercept as a fraction of the saturated
                    ' model's gain. For example, intercept −100, term −80 and saturated 0 give
                    ' 20/100 = 0.2, so cell 5 holds R² − 0.2 and cell 6 holds 0.8.
                    Lambda = System.Math.Abs(Parameters2.InterceptLogLike - Parameters2.ReportData.Terms(Margin).LogLike) / System.Math.Abs(Parameters2.PerfectLogLike - Parameters2.InterceptLogLike)
                Else
                    Lambda = 0.0#
                End If
                _rowValues(4) = ValueFormatter.FormatValue(Lambda, SubtitleText)
                _rowValues(5) = ValueFormatter.FormatValue(Parameters2.ModelRSquared - Lambda, SubtitleText)
                _rowValues(6) = ValueFormatter.FormatValue(1 - Lambda, SubtitleText)
            End If
            ' A label longer than the limit goes on its own line, followed by the numbers on a row
            ' with an empty label.
            If Len(_rowValues(1)) > Parameters2.MaxLabelLength Then
                Call ReportPrinter.WriteCells(_rowValues(1), 0, HeTestKind)
                Call ReportPrinter.WriteRow("", 0, _rowValues(2), 0, _rowValues(3), Alignment, _rowValues(4), Alignment, _rowValues(5), Alignment, _rowValues(6), Alignment, HeTestKind)
            Else
                Call ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), Alignment, _rowValues(3), Alignment, _rowValues(4), Alignment, _rowValues(5), Alignment, _rowValues(6), Alignment, HeTestKind)
            End If
            ' A page resets only while Margin is below NumTerms. The last term, model and
            ' saturated rows therefore stay under the current header even when they pass
            ' PageLimit.
            If Lag = ReportSettings.PageLayout.PageLimit And Margin < Parameters2.ReportData.NumTerms Then
                Lag = 0
            End If
        Next

        ' With no intercept, a note line follows the table after a blank line.
        If Parameters2.ReportData.Intercept = 0 Then
            Call ReportPrinter.WriteBlankLine(HeTestKind)
            _rowValues(1) = StringTable.GetString(1072945)
            Call ReportPrinter.WriteCells(_rowValues(1), 0, HeTestKind)
        End If

        ' Closes the section after all rows and the optional note.
        Call ReportPrinter.WriteSectionBreaks(HeTestKind)
    End Sub

    Private Sub BuildRulers()
        ' The title ruler must be set before the title block is written.
        HeTestKind.TitleRuler = _rulers(6)
        Call ReportPrinter.WriteTitleBlock(HeTestKind)
        Call ReportPrinter.ApplyTabStops(_rulers(1), HeTestKind)
        Call ReportPrinter.ApplyFormatting(HeTestKind, 1, 1)
        ' For a ModelType other than 1, 2 or 3, Hint keeps whatever value it already had.
        Select Case Parameters2.ModelType
            Case 1
                Hint = StringTable.GetString(663066)
            Case 2
                Hint = StringTable.GetString(866509)
            Case 3
                Hint = StringTable.GetString(663186)
        End Select
        Call ReportPrinter.WriteSectionTitle(Hint, 0, HeTestKind)
        Call ReportPrinter.WriteBlankLine(HeTestKind)
        ' The caption rows use a different ruler from the title line above them.
        Call ReportPrinter.ApplyTabStops(_rulers(3), HeTestKind)
        Call ReportPrinter.ApplyFormatting(HeTestKind, 1, 1)
        Select Case Parameters2.ModelType
            Case 1
                Call ReportPrinter.WriteRow(StringTable.GetString(830266), 0, StringTable.GetString(201726), 0, StringTable.GetString(128886), 0, StringTable.GetString(960001), 0, "", 0, StringTable.GetString(1113344), 0, HeTestKind)
                Call ReportPrinter.WriteRow(StringTable.GetString(340341), 0, StringTable.GetString(821983), 0, StringTable.GetString(340974), 0, StringTable.GetString(797137), 0, StringTable.GetString(960001), 0, StringTable.GetString(824648), 0, HeTestKind)
                Call ReportPrinter.WriteRow(StringTable.GetString(352848), 0, StringTable.GetString(899406), 0, StringTable.GetString(899415), 0, StringTable.GetString(951528), 0, StringTable.GetString(817308), 0, StringTable.GetString(951543), 0, HeTestKind)

            Case 2
                ' Types 2 and 3 insert Parameters2.ConfidenceText into the captions of two
                ' columns.
                Call ReportPrinter.WriteRow(StringTable.GetString(830266), 0, StringTable.GetString(201726), 0, StringTable.GetString(128886), 0, StringTable.GetString(416322) + Parameters2.ConfidenceText + StringTable.GetString(29085), 0, StringTable.GetString(416393) + Parameters2.ConfidenceText + StringTable.GetString(29085), 0, StringTable.GetString(1113344), 0, HeTestKind)
                Call ReportPrinter.WriteRow(StringTable.GetString(340341), 0, StringTable.GetString(821983), 0, StringTable.GetString(340974), 0, StringTable.GetString(840363), 0, StringTable.GetString(840363), 0, StringTable.GetString(824648), 0, HeTestKind)
                Call ReportPrinter.WriteRow(StringTable.GetString(352848), 0, StringTable.GetString(899406), 0, StringTable.GetString(899415), 0, StringTable.GetString(823061), 0, StringTable.GetString(823061), 0, StringTable.GetString(951543), 0, HeTestKind)

            Case 3
                ' Type 3 writes five caption columns instead of six.
                Call ReportPrinter.WriteRow(StringTable.GetString(830266), 0, StringTable.GetString(201726), 0, StringTable.GetString(1113344), 0, StringTable.GetString(416322) + Parameters2.ConfidenceText + StringTable.GetString(29085), 0, StringTable.GetString(416393) + Parameters2.ConfidenceText + StringTable.GetString(29085), 0, HeTestKind)
                Call ReportPrinter.WriteRow(StringTable.GetString(340341), 0, StringTable.GetString(821983), 0, StringTable.GetString(824648), 0, StringTable.GetString(840363), 0, StringTable.GetString(840363), 0, HeTestKind)
                Call ReportPrinter.WriteRow(StringTable.GetString(352848), 0, StringTable.GetString(899406), 0, StringTable.GetString(951543), 0, StringTable.GetString(823061), 0, StringTable.GetString(823061), 0, HeTestKind)

        End Select
        ' Resets formatting to 0, 0 so that later rows are not printed in the caption style.
        Call ReportPrinter.ApplyFormatting(HeTestKind, 0, 0)
    End Sub


End Class
End Namespace
