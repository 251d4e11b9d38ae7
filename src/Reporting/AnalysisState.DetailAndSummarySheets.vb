' Builds two paginated report sheets from stored step results and writes them through
' ReportPrinter into the Heterogeneity target: a per-row detail sheet and a per-step summary
' sheet. Each sheet sets the output width, registers a section entry, then loops over its rows. It
' repeats the title block and column headings whenever the Iterations page counter is zero, and
' resets that counter at the page limit or on the last row. In both loops one index prints nothing
' and only captures TotX from PoissonSummaries(1); both derive a fraction from the log-likelihood
' gap against _model.CurrentLogLike.
Namespace Reporting
Partial Friend NotInheritable Class AnalysisState

    ''' <summary>
    ''' Scratch row buffer used from index 1; index 0 is never written. It is re-dimensioned for
    ''' every printed row, so any column not assigned in that pass reaches WriteRow as Nothing.
    ''' </summary>
    Private _rowValues As Object()

    ''' <summary>
    ''' Writes one row for each PoissonDetails entry from 1 to RowOffset, except entry 2.
    ''' </summary>
    Private Sub WriteDetailSheet()

        ReportSettings.PageLayout.OutputWidth = 7 + RowOffset
        Iterations = 0
        Dim TotX, I As Integer

        ReportPrinter.AddSectionEntry(15, 15, Rotation, _sectionLists)
        Heterogeneity.FirstSectionTitle = 1
        TotX = 0
        ' Index 2 prints nothing and only loads TotX. Because that happens after index 1, row 1's
        ' fourth column subtracts zero, while later rows subtract TotX.
        For I = 1 To RowOffset
            If I = 2 Then

                TotX = PoissonSummaries(1).NumXs
            Else

                ' Iterations counts the rows on the current page. A value of zero means a new
                ' page, so the title, file details and two heading lines are written again.
                If Iterations = 0 Then
                    Heterogeneity.TitleRuler = _rulers(1)
                    ReportPrinter.WriteTitleBlock(Heterogeneity)
                    ProgressReporter.DoEvents()
                    ReportPrinter.ApplyTabStops(_rulers(1), Heterogeneity)
                    ReportPrinter.ApplyFormatting(Heterogeneity, 1, 1)
                    ReportPrinter.WriteSectionTitle(StringTable.GetString(867185), 0, Heterogeneity)
                    ReportPrinter.ApplyFormatting(Heterogeneity, 0, 0)
                    ReportPrinter.WriteCells(StringTable.GetString(950747) + _model.OutputFileName, 0, Heterogeneity)
                    ReportPrinter.WriteCells(StringTable.GetString(950780) + _suffix, 0, Heterogeneity)
                    If _model.NumInteractions > 0 Then
                        ReportPrinter.WriteCells(StringTable.GetString(941583) + _model.InteractionText, 0, Heterogeneity)
                    End If
                    ReportPrinter.WriteBlankLine(Heterogeneity)
                    ReportPrinter.ApplyFormatting(Heterogeneity, 1, 1)
                    ReportPrinter.ApplyTabStops(_rulers(10), Heterogeneity)
                    ReportPrinter.WriteRow("", 0, "", 0, StringTable.GetString(808561), 0, StringTable.GetString(808561), 0, StringTable.GetString(843027), 0, "", 0,
           StringTable.GetString(799489), 0, StringTable.GetString(799489), 0, Heterogeneity)

                    ReportPrinter.WriteRow(StringTable.GetString(803426), 0, StringTable.GetString(830424), 0, StringTable.GetString(951249), 0, StringTable.GetString(951260), 0,
                    StringTable.GetString(843034), 0, StringTable.GetString(650404), 0, StringTable.GetString(830499), 0, StringTable.GetString(830514), 0, Heterogeneity)
                    ReportPrinter.ApplyFormatting(Heterogeneity, 0, 0)
                End If
                Iterations = Iterations + 1

                ReDim _rowValues(8)
                If I = 1 Then
                    _rowValues(1) = 0
                    _rowValues(2) = StringTable.GetString(570593)
                    _rowValues(3) = PoissonDetails(I).NumTerms
                    _rowValues(4) = PoissonDetails(I).MX - TotX
                Else
                    ' Rows after the skipped index are numbered from 1, so I = 3 prints 1 and I =
                    ' 4 prints 2.
                    _rowValues(1) = I - 2
                    If PoissonDetails(I).Action = 1 Then
                        _rowValues(2) = StringTable.GetString(521946)
                    Else
                        _rowValues(2) = StringTable.GetString(951267)
                    End If
                    _rowValues(3) = PoissonDetails(I).NumTerms - 1
                    _rowValues(4) = PoissonDetails(I).MX - TotX
                End If
                _rowValues(5) = ValueFormatter.FormatValue(PoissonDetails(I).LogLike, _labels(6))
                ' Fraction is 1 − exp((2/n)·(current − row log-likelihood)), where n is the cases
                ' in term 0 plus the missing ones. For example, n = 100, current −60 and row −50
                ' give exponent −0.2, exp ≈ 0.819 and fraction ≈ 0.181. If the row's value does
                ' not exceed the current one, the fraction is 0.
                If _model.CurrentLogLike < PoissonDetails(I).LogLike Then
                    Fraction = 1.0# - Math.Exp((2.0# / (_model.NumCasesInTerm0 + _model.NumCasesMissingInTerm0)) * (_model.CurrentLogLike - PoissonDetails(I).LogLike))
                Else
                    Fraction = 0.0#
                End If
                _rowValues(6) = ValueFormatter.FormatValue(Fraction, _labels(13))
                ' The seventh column is filled only when Varin is greater than 0.
                If PoissonDetails(I).Varin > 0 Then _rowValues(7) = _model.DataSet.Terms(PoissonDetails(I).Varin).NameCase
                ' The eighth column is filled only for rows whose Action is not 1, and only when
                ' VarOut is greater than 0.
                If PoissonDetails(I).Action <> 1 Then
                    If PoissonDetails(I).VarOut > 0 Then _rowValues(8) = _model.DataSet.Terms(PoissonDetails(I).VarOut).NameCase
                End If
                ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), 0, _rowValues(3), IterationLimit, _rowValues(4), IterationLimit, _rowValues(5), 0, _rowValues(6), IterationLimit, _rowValues(7), 0, _rowValues(8), 0, Heterogeneity)
                ' Resetting after a full page or after the final row makes the next row start with
                ' fresh headings.
                If Iterations = ReportSettings.PageLayout.PageLimit Or I = RowOffset Then Iterations = 0
            End If
        Next I
        ReportPrinter.WriteSectionBreaks(Heterogeneity)

    End Sub

    ''' <summary>
    ''' Writes a row for step 0 and for each step from 2 to _model.NumSteps; step 1 only loads TotX.
    ''' UpperLimit carries the previous row's fraction from one iteration to the next, so it is
    ''' zeroed before the loop.
    ''' </summary>
    Private Sub WriteSummarySheet()
        ReportSettings.PageLayout.OutputWidth = 7 + _model.DataSet.NumTerms
        Iterations = 0
        Dim TotX, I As Integer
        ReportPrinter.AddSectionEntry(6, 6, Rotation, _sectionLists)
        UpperLimit = 0.0#
        Heterogeneity.FirstSectionTitle = 1
        TotX = 0
        For I = 0 To _model.NumSteps
            If I = 1 Then
                TotX = PoissonSummaries(1).NumXs
            Else

                If Iterations = 0 Then
                    Heterogeneity.TitleRuler = _rulers(1)
                    ReportPrinter.WriteTitleBlock(Heterogeneity)
                    ProgressReporter.DoEvents()
                    ReportPrinter.ApplyTabStops(_rulers(1), Heterogeneity)
                    ReportPrinter.ApplyFormatting(Heterogeneity, 1, 1)
                    ReportPrinter.WriteSectionTitle(StringTable.GetString(867281), 0, Heterogeneity)
                    ReportPrinter.ApplyFormatting(Heterogeneity, 0, 0)
                    ReportPrinter.WriteCells(StringTable.GetString(950747) + _model.OutputFileName, 0, Heterogeneity)
                    ReportPrinter.WriteCells(StringTable.GetString(950780) + _suffix, 0, Heterogeneity)
                    If _model.NumInteractions > 0 Then
                        ReportPrinter.WriteCells(StringTable.GetString(941583) + _model.InteractionText, 0, Heterogeneity)
                    End If
                    ReportPrinter.WriteBlankLine(Heterogeneity)
                    ReportPrinter.ApplyFormatting(Heterogeneity, 1, 1)
                    ReportPrinter.ApplyTabStops(_rulers(8), Heterogeneity)
                    ReportPrinter.WriteRow(StringTable.GetString(840588), 0, StringTable.GetString(840588), 0, StringTable.GetString(843027), 0,
           StringTable.GetString(650404), 0, StringTable.GetString(650404), 0, Heterogeneity)

                    ReportPrinter.WriteRow(StringTable.GetString(951249), 0, StringTable.GetString(951260), 0, StringTable.GetString(843034), 0,
           StringTable.GetString(340963), 0, StringTable.GetString(247822), 0, Heterogeneity)

                    ReportPrinter.ApplyFormatting(Heterogeneity, 0, 0)
                End If
                Iterations = Iterations + 1

                ReDim _rowValues(7)
                ' Step 0 prints as row 0. Later steps shift down by one, so step 2 is row 1.
                If I = 0 Then
                    _rowValues(1) = I
                Else
                    _rowValues(1) = I - 1
                End If
                ' Step 0 shows the current log-likelihood, zero in column 2 and a fraction of 0,
                ' which makes it the starting point for the increments in column 5.
                If I = 0 Then
                    _rowValues(3) = ValueFormatter.FormatValue(_model.CurrentLogLike, _labels(6))
                    Fraction = 0.0#
                    _rowValues(2) = I
                Else
                    ' TotX is already set here, because step 1 runs before any step that reaches
                    ' this branch.
                    _rowValues(2) = PoissonSummaries(I).NumXs - TotX
                    _rowValues(3) = ValueFormatter.FormatValue(PoissonSummaries(I).LogLike, _labels(6))
                    If _model.CurrentLogLike < PoissonSummaries(I).LogLike Then
                        Fraction = 1.0# - Math.Exp((2.0# / (_model.NumCasesInTerm0 + _model.NumCasesMissingInTerm0)) * (_model.CurrentLogLike - PoissonSummaries(I).LogLike))
                    Else
                        Fraction = 0.0#
                    End If
                End If
                _rowValues(4) = ValueFormatter.FormatValue(Fraction, _labels(13))
                ' Column 5 is the increase over the previous printed row. For example, fractions
                ' 0, 0.12 and 0.18 give 0, 0.12 and 0.06.
                _rowValues(5) = ValueFormatter.FormatValue(Fraction - UpperLimit, _labels(13))
                UpperLimit = Fraction
                ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), IterationLimit, _rowValues(3), IterationLimit, _rowValues(4), IterationLimit, _rowValues(5), IterationLimit, Heterogeneity)

                ' Ending a page on the last step matches the detail sheet, so both sheets close
                ' their final page the same way before the section breaks.
                If Iterations = ReportSettings.PageLayout.PageLimit Or I = _model.NumSteps Then Iterations = 0
            End If
        Next I
        ReportPrinter.WriteSectionBreaks(Heterogeneity)

    End Sub

End Class
End Namespace
