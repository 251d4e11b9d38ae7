' Writes two best-subset report tables: a step-by-step detail table built from DetailRows, and a
' default summary of likelihood-ratio tests with one row per term plus extra rows for the model.
' Both tables fill the shared RawValues array one row at a time and pass it to
' ReportPrinter.WriteRow. Both use the shared _linesOnPage counter to decide when to print
' headings again. WriteDefaultSummary calls WriteHeader whenever that counter is zero, so the
' counter must be reset to 0 before its loop.
Option Strict Off
Option Explicit On

Namespace Reporting
Partial Friend NotInheritable Class BestSubsetSelector

    ''' <summary>
    ''' Writes one row per Width from 1 to MaxValue. Each row holds the step number, an action
    ''' label, the term count, MX, the formatted log-likelihood, and the names of the entering and
    ''' leaving terms.
    ''' </summary>
    Private Sub WriteDetailSection()
        Dim startValue As Integer
        Dim endValue As Integer

        ' The output width grows with the number of rows; for example, a MaxValue of 5 gives a
        ' width of 12.
        ReportSettings.PageLayout.OutputWidth = 7 + MaxValue

        ' Starting the counter at zero makes the first pass through the loop print the title block
        ' and the column headings.
        _linesOnPage = 0

        startValue = 40
        endValue = 40
        ReportPrinter.AddSectionEntry(startValue, endValue, SectionCount2, Sections)
        Report.FirstSectionTitle = 1

        For Width = 1 To MaxValue
            If _linesOnPage = 0 Then
                Report.TitleRuler = Rulers(1)
                ReportPrinter.WriteTitleBlock(Report)
                ProgressReporter.DoEvents()
                ReportPrinter.ApplyTabStops(Rulers(1), Report)

                ReportPrinter.ApplyFormatting(Report, 1, 1)
                ReportPrinter.WriteSectionTitle(StringTable.GetString(865157), 0, Report)
                ReportPrinter.ApplyTabStops(Rulers(13), Report)
                ReportPrinter.WriteRow("", 0, "", 0, StringTable.GetString(808561), 0, StringTable.GetString(808561), 0, StringTable.GetString(843027), 0, StringTable.GetString(799489), 0, StringTable.GetString(799489), 0, Report)
                ReportPrinter.WriteRow(StringTable.GetString(803426), 0, StringTable.GetString(830424), 0, StringTable.GetString(951249), 0, StringTable.GetString(951260), 0, StringTable.GetString(843034), 0, StringTable.GetString(830499), 0, StringTable.GetString(830514), 0, Report)
                ReportPrinter.ApplyFormatting(Report, 0, 0)
            End If


            _linesOnPage = _linesOnPage + 1
            ' ReDim without Preserve clears all eight slots on every row, so the leaving-term name
            ' from an earlier row cannot show up in column 7.
            ReDim RawValues(7)
            RawValues(1) = Width

            ' A Varin of zero or less means there is no entering term, so a fixed label is shown
            ' instead of indexing Terms.
            If DetailRows(Width).Varin > 0 Then
                RawValues(6) = Data.ReportData.Terms(DetailRows(Width).Varin).NameCase
            Else
                RawValues(6) = StringTable.GetString(387269)
            End If


            ' When Action is 1, column 7 stays empty. For any other Action, VarOut must be a valid
            ' Terms index.
            If DetailRows(Width).Action = 1 Then
                RawValues(2) = StringTable.GetString(521946)
            Else
                RawValues(2) = StringTable.GetString(951267)
                RawValues(7) = Data.ReportData.Terms(DetailRows(Width).VarOut).NameCase
            End If

            RawValues(3) = DetailRows(Width).NumTerms
            RawValues(4) = DetailRows(Width).MX
            RawValues(5) = ValueFormatter.FormatValue(DetailRows(Width).LogLike, LabelX)
            ReportPrinter.WriteRow(RawValues(1), 0, RawValues(2), DefaultIndex, RawValues(3), DefaultIndex, RawValues(4), DefaultIndex, RawValues(5), 0, RawValues(6), DefaultIndex, RawValues(7), DefaultIndex, Report)
            ' For example, with a PageLimit of 20 and a MaxValue of 45, headings print before rows
            ' 1, 21 and 41, and a blank line follows rows 20, 40 and 45.
            If _linesOnPage = ReportSettings.PageLayout.PageLimit Or Width = MaxValue Then
                _linesOnPage = 0
                ReportPrinter.WriteBlankLine(Report)
            End If
        Next Width

    End Sub

    ''' <summary>
    ''' Prints the title block with Rulers(7), then a bold section title, then four rows of column
    ''' headings for the summary table.
    ''' </summary>
    Private Sub WriteHeader()

        Report.TitleRuler = Rulers(7)
        ReportPrinter.WriteTitleBlock(Report)
        ReportPrinter.ApplyTabStops(Rulers(7), Report)

        ReportPrinter.ApplyFormatting(Report, 1, 1)
        ReportPrinter.WriteSectionTitle(StringTable.GetString(866320), 0, Report)
        ReportPrinter.ApplyFormatting(Report, 1, 1)
        ReportPrinter.WriteRow("", 0, "", 0, "", 0, StringTable.GetString(959378), 0, "", 0, "", 0, Report)
        ReportPrinter.WriteRow("", 0, "", 0, "", 0, StringTable.GetString(959395), 0, "", 0, "", 0, Report)
        ReportPrinter.WriteRow(StringTable.GetString(799489), 0, "", 0, "", 0, StringTable.GetString(950567), 0, StringTable.GetString(799954), 0, "", 0, Report)
        ReportPrinter.WriteRow(StringTable.GetString(853160), 0, StringTable.GetString(797856), 0, StringTable.GetString(950567), 0, StringTable.GetString(959416), 0, StringTable.GetString(799963), 0, "", 0, Report)
        ReportPrinter.ApplyFormatting(Report, 0, 0)

    End Sub

    ''' <summary>
    ''' With an intercept, row 1 shows the null model. The last row, NumTerms + 1, shows the full
    ''' model. The rows in between show each term's test against the model.
    ''' </summary>
    Private Sub WriteDefaultSummary()
        Dim startValue As Integer
        Dim endValue As Integer

        startValue = 7
        endValue = 7
        ReportPrinter.AddSectionEntry(startValue, endValue, SectionCount2, Sections)
        ReportSettings.PageLayout.OutputWidth = 7 + Data.ReportData.NumTerms
        _linesOnPage = 0
        Report.FirstSectionTitle = 1
        ' For example, with 3 terms and an intercept, row 1 is the null model, rows 2 and 3 are
        ' terms, and row 4 is the full model. Without an intercept, row 1 takes the term branch.
        For Phase2 = 1 To Data.ReportData.NumTerms + 1
            If _linesOnPage = 0 Then
                WriteHeader()
            End If
            _linesOnPage = _linesOnPage + 1
            ' RawValues(6) is never set, so the sixth column stays blank. The model row also
            ' leaves columns 4 and 5 blank.
            ReDim RawValues(6)
            If (Phase2 = 1 And Data.ReportData.Intercept = 1) Then
                ' For example, with 12 coefficients and 3 groups, the degrees of freedom are 12 -
                ' 2 = 10.
                DegreesOfFreedom = SubModel.NumBs - (Data.GroupCount - 1.0)
                RawValues(1) = StringTable.GetString(352854)
                RawValues(2) = DegreesOfFreedom
                RawValues(3) = ValueFormatter.FormatValue(-2 * Data.NullLogLike, LabelX)
                ' This is twice the log-likelihood gap. For example, null -120 and model -110 give
                ' 20. The p-value is one minus what ChiSquareCdf returns for this statistic and
                ' df.
                EffectSize = 2 * Math.Abs(Data.NullLogLike - Data.ModelLogLike)
                PValue = 1 - NormalDistribution.ChiSquareCdf(EffectSize, DegreesOfFreedom)

                RawValues(4) = ValueFormatter.FormatValue(EffectSize, LabelX)
                RawValues(5) = ValueFormatter.FormatValue(PValue, NoteText)
            ElseIf Phase2 = Data.ReportData.NumTerms + 1 Then
                RawValues(1) = StringTable.GetString(951032)
                If Data.ReportData.Intercept = 1 Then
                    DegreesOfFreedom = SubModel.NumBs - (Data.GroupCount - 1)
                Else : DegreesOfFreedom = SubModel.NumBs
                End If
                RawValues(2) = DegreesOfFreedom

                RawValues(3) = ValueFormatter.FormatValue(-2 * Data.ModelLogLike, LabelX)
            Else
                ' For example, a term with 2 degrees of freedom and 4 groups gives 2 × 3 = 6.
                DegreesOfFreedom = Data.ReportData.Terms(Phase2).NumDF * (Data.GroupCount - 1)
                RawValues(1) = Data.ReportData.Terms(Phase2).NameCase
                RawValues(2) = DegreesOfFreedom

                RawValues(3) = ValueFormatter.FormatValue(-2 * Data.ReportData.Terms(Phase2).LogLike, LabelX)
                ' For example, a term log-likelihood of -115 against a model of -110 gives a
                ' statistic of 10.
                EffectSize = 2 * Math.Abs(Data.ReportData.Terms(Phase2).LogLike - Data.ModelLogLike)
                PValue = 1 - NormalDistribution.ChiSquareCdf(EffectSize, DegreesOfFreedom)
                RawValues(4) = ValueFormatter.FormatValue(EffectSize, LabelX)
                RawValues(5) = ValueFormatter.FormatValue(PValue, NoteText)
            End If
            ' A name longer than MaxNameLength goes on its own line, and the numbers follow on the
            ' next row with an empty first cell. The line counter still rises only once.
            If Len(RawValues(1)) > Data.MaxNameLength Then
                ReportPrinter.WriteCells(RawValues(1), 0, Report)
                ReportPrinter.WriteRow("", 0, RawValues(2), 0, RawValues(3), DefaultIndex, RawValues(4), DefaultIndex, RawValues(5), DefaultIndex, RawValues(6), DefaultIndex, Report)
            Else
                ReportPrinter.WriteRow(RawValues(1), 0, RawValues(2), DefaultIndex, RawValues(3), DefaultIndex, RawValues(4), DefaultIndex, RawValues(5), DefaultIndex, RawValues(6), DefaultIndex, Report)
            End If
            ' No reset happens for Phase2 = NumTerms or the row after it, so the last rows never
            ' start a new heading.
            If _linesOnPage = ReportSettings.PageLayout.PageLimit And Phase2 < Data.ReportData.NumTerms Then
                _linesOnPage = 0
            End If
        Next Phase2
        ReportPrinter.WriteBlankLine(Report)

        ' RawValues(1) is reused to print a closing note between two blank lines.
        RawValues(1) = StringTable.GetString(1113087)
        ReportPrinter.WriteCells(RawValues(1), 0, Report)

        ReportPrinter.WriteBlankLine(Report)

    End Sub

End Class
End Namespace
