' Writes one report section as a table with a row per model term plus two summary rows, paginated
' to the configured page limit. WriteHeader drives the loop and calls WriteTitleRow whenever
' _linesOnPage is zero, which repeats the heading on each new page. Both methods write through
' ReportPrinter to the shared _sheet, and they share the _rowValues buffer and the Data fields,
' including Data.Maximum, which WriteHeader sets before the loop and reuses in later rows.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder13

    Private Sub WriteTitleRow()

        ' The same ruler sets the title ruler and the tab stops, so the heading and the data rows
        ' line up on the same columns.
        _sheet.TitleRuler = _rulers(14)
        ReportPrinter.WriteTitleBlock(_sheet)
        ReportPrinter.ApplyTabStops(_rulers(14), _sheet)
        ReportPrinter.ApplyFormatting(_sheet, 1, 1)
        ReportPrinter.WriteSectionTitle(StringTable.GetString(866377), 0, _sheet)
        ReportPrinter.ApplyFormatting(_sheet, 1, 1)
        ReportPrinter.WriteRow("", 0, "", 0, "", 0, StringTable.GetString(647241), 0, StringTable.GetString(959441), 0, StringTable.GetString(959441), 0, _sheet)
        ReportPrinter.WriteRow(StringTable.GetString(950907), 0, "", 0, StringTable.GetString(843027), 0, StringTable.GetString(959460), 0, StringTable.GetString(959395), 0, _
                             StringTable.GetString(1150656), 0, _sheet)
        ReportPrinter.WriteRow(StringTable.GetString(853160), 0, StringTable.GetString(797856), 0, StringTable.GetString(843034), 0, StringTable.GetString(950907), 0, StringTable.GetString(647241), 0, _
                             StringTable.GetString(647241), 0, _sheet)
        ' Formatting goes back to 0,0 after the heading, which was written under 1,1, so the data
        ' rows that follow are not written with the heading settings.
        ReportPrinter.ApplyFormatting(_sheet, 0, 0)

    End Sub

    ''' <summary>
    ''' Emits NumTerms + 2 rows in all: a row for each term index, then the rows at NumTerms + 1 and
    ''' NumTerms + 2.
    ''' </summary>
    Private Sub WriteHeader()

        ' Prints the maximum likelihood portion of the report.

        ReportPrinter.AddSectionEntry(37, 37, _sectionCount, Sections)
        ReportSettings.PageLayout.OutputWidth = 7 + Data.ModelType.NumTerms

        _linesOnPage = 0
        ' Example: Variance -100, Lower -40 and Sigma -20 give |-60| / |80| = 0.75. If Variance is
        ' not below Lower, the value is 0.
        If Data.Variance < Data.Lower Then
            Data.Maximum = System.Math.Abs(Data.Variance - Data.Lower) / System.Math.Abs(Data.Sigma - Data.Variance)
        Else
            Data.Maximum = 0.0#
        End If

        _sheet.FirstSectionTitle = 1

        ' The loop index lives in a field, so the row being built is part of the object's state.
        For _termIndex = 1 To Data.ModelType.NumTerms + 2
            ' Make a new page if necessary.
            If _linesOnPage = 0 Then WriteTitleRow()
            _linesOnPage = _linesOnPage + 1

            ' ReDim without Preserve empties every cell on each pass, so cells a branch does not
            ' set stay empty for that row.
            ReDim _rowValues(6)
            ' With no intercept, index 1 falls through to the ordinary term branch.
            If _termIndex = 1 And Data.ModelType.Intercept = 1 Then
                ' Print the intercept statistics.
                MaxEffect = Data.ModelType.Terms(_termIndex).NumDF
                _rowValues(1) = StringTable.GetString(352854)
                _rowValues(2) = MaxEffect
                _rowValues(3) = ValueFormatter.FormatValue(Data.Variance, FormatStrings(6))
                _rowValues(4) = ValueFormatter.FormatValue(0.0#, FormatStrings(13))
            ElseIf _termIndex = Data.ModelType.NumTerms + 2 Then
                _rowValues(1) = StringTable.GetString(1113313)
                _rowValues(2) = Data.Kappa
                _rowValues(3) = ValueFormatter.FormatValue(Data.Sigma, FormatStrings(6))
                _rowValues(4) = ValueFormatter.FormatValue(1.0#, FormatStrings(13))
                _rowValues(6) = ValueFormatter.FormatValue(0.0#, FormatStrings(13))
            ElseIf _termIndex = Data.ModelType.NumTerms + 1 Then
                _rowValues(1) = StringTable.GetString(951032)
                MaxEffect = _subModel.NumActiveXs
                _rowValues(2) = MaxEffect
                _rowValues(3) = ValueFormatter.FormatValue(Data.Lower, FormatStrings(6))
                _rowValues(4) = ValueFormatter.FormatValue(Data.Maximum, FormatStrings(13))
                _rowValues(5) = ValueFormatter.FormatValue(0.0#, FormatStrings(13))
                _rowValues(6) = ValueFormatter.FormatValue(1.0# - Data.Maximum, FormatStrings(13))
            Else
                ' Print the information for a term.
                MaxEffect = Data.ModelType.Terms(_termIndex).NumDF
                _rowValues(1) = Data.ModelType.Terms(_termIndex).NameCase
                _rowValues(2) = MaxEffect
                _rowValues(3) = ValueFormatter.FormatValue(Data.ModelType.Terms(_termIndex).LogLike, FormatStrings(6))
                ' Example: Variance -100, LogLike -60 and Sigma -20 give 40 / 80 = 0.5. Column 6
                ' is then 0.5, and column 5 is Maximum - 0.5.
                If Data.Variance < Data.ModelType.Terms(_termIndex).LogLike Then
                    ' Only do this calculation if the result will be sensible.
                    LeftMargin = System.Math.Abs(Data.Variance - Data.ModelType.Terms(_termIndex).LogLike) / System.Math.Abs(Data.Sigma - Data.Variance)
                Else
                    ' A large negative value marks the case where the ratio is not computed.
                    LeftMargin = -1.7E+308
                End If
                _rowValues(4) = ValueFormatter.FormatValue(LeftMargin, FormatStrings(13))
                _rowValues(5) = ValueFormatter.FormatValue(Data.Maximum - LeftMargin, FormatStrings(13))
                _rowValues(6) = ValueFormatter.FormatValue(1.0# - LeftMargin, FormatStrings(13))
            End If

            ' Print the statistics.
            If Len(_rowValues(1)) > Data.Levels Then
                ReportPrinter.WriteCells(_rowValues(1), 0, _sheet)
                ReportPrinter.WriteRow("", 0, _rowValues(2), 0, _rowValues(3), OutputFlags, _rowValues(4), OutputFlags, _rowValues(5), OutputFlags, _
                                     _rowValues(6), OutputFlags, _sheet)
            Else
                ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), OutputFlags, _rowValues(3), OutputFlags, _rowValues(4), OutputFlags, _rowValues(5), OutputFlags, _
                                     _rowValues(6), OutputFlags, _sheet)
            End If
            ' Resetting the counter makes the next pass print the heading again. The index test
            ' means no break happens after term NumTerms, so the last term and both summary rows
            ' stay on one page.
            If _linesOnPage = ReportSettings.PageLayout.PageLimit And _termIndex < Data.ModelType.NumTerms Then _linesOnPage = 0
        Next

        ReportPrinter.WriteBlankLine(_sheet)

        ' When the model has no intercept, a note line and a blank line are added under the table.
        If Data.ModelType.Intercept = 0 Then
            _rowValues(1) = StringTable.GetString(1150685)
            ReportPrinter.WriteCells(_rowValues(1), 0, _sheet)
            ReportPrinter.WriteBlankLine(_sheet)
        End If

    End Sub

End Class
End Namespace
