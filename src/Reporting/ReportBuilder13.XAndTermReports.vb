' Writes two tabular report sections for a fitted model into the shared _sheet: a per-coefficient
' table of estimates, odds ratios and interval bounds, and a per-term table of likelihood
' statistics with chi-square p-values. Both tables page by counting rows in _linesOnPage against
' ReportSettings.PageLayout.PageLimit and reprint their headings whenever the counter is back at
' zero. They reuse the shared _rowValues buffer, which each row clears with ReDim. WriteTermReport
' draws its headings through WriteTitleSection, while WriteXReport writes its own.
Namespace Reporting
    Partial Friend NotInheritable Class ReportBuilder13

        ''' <summary>
        ''' Writes one row per active X, reading the estimate from _subModel.Beta and its variance
        ''' from the diagonal of _subModel.XXI at the same index.
        ''' </summary>
        Private Sub WriteXReport()

            ' The output width grows with the number of rows to be written, e.g. 4 active Xs give
            ' a width of 11.
            ReportSettings.PageLayout.OutputWidth = 7 + _subModel.NumActiveXs
            _linesOnPage = 0
            ReportPrinter.AddSectionEntry(7, 7, _sectionCount, Sections)
            _sheet.FirstSectionTitle = 1
            For ColumnIndex = 1 To _subModel.NumActiveXs
                ' A zero counter means a new page (or the first row), so the title block, tab
                ' stops and three header rows are written before this row.
                If _linesOnPage = 0 Then
                    _sheet.TitleRuler = _rulers(1)
                    ReportPrinter.WriteTitleBlock(_sheet)
                    ProgressReporter.DoEvents()
                    ReportPrinter.ApplyTabStops(_rulers(1), _sheet)
                    ReportPrinter.ApplyFormatting(_sheet, 1, 1)
                    ReportPrinter.WriteSectionTitle(StringTable.GetString(865923), 0, _sheet)
                    ReportPrinter.ApplyTabStops(_rulers(5), _sheet)
                    ReportPrinter.WriteRow("", 0, StringTable.GetString(201726), 0, StringTable.GetString(942393), 0, StringTable.GetString(416322) & Data.Method & StringTable.GetString(29085), 0, StringTable.GetString(416393) & Data.Method & StringTable.GetString(29085), 0, _sheet)
                    ReportPrinter.WriteRow(StringTable.GetString(830266), 0, StringTable.GetString(821983), 0, StringTable.GetString(824648), 0, StringTable.GetString(840363), 0, StringTable.GetString(840363), 0, _sheet)
                    ReportPrinter.WriteRow(StringTable.GetString(340341), 0, StringTable.GetString(949562), 0, StringTable.GetString(1183902), 0, StringTable.GetString(823061), 0, StringTable.GetString(823061), 0, _sheet)
                    ReportPrinter.ApplyFormatting(_sheet, 0, 0)
                End If

                _linesOnPage += 1

                ' ReDim without Preserve clears the previous row's values, so a skipped branch
                ' cannot leak old cells into this row.
                ReDim _rowValues(5)
                _rowValues(1) = Data.ModelType.df(_subModel.IXD(ColumnIndex)).Label
                _rowValues(2) = ValueFormatter.FormatValue(_subModel.Beta(ColumnIndex), FormatStrings(1))


                ' Estimates above 100 skip the odds ratio and bounds entirely, and all three cells
                ' get the fixed value -1.7E+308 instead of a formatted number.
                If _subModel.Beta(ColumnIndex) > 100 Then
                    _rowValues(3) = -1.7E+308
                    _rowValues(4) = -1.7E+308
                    _rowValues(5) = -1.7E+308
                Else
                    _rowValues(3) = ValueFormatter.FormatValue(Math.Exp(_subModel.Beta(ColumnIndex)), FormatStrings(1))                    'Odds Ratio
                    ' The standard error is the square root of the diagonal entry, scaled by
                    ' Data.Deviation only when Data.Cycles is nonzero; Abs keeps Sqrt from getting
                    ' a negative argument.
                    If Data.Cycles = 0 Then
                        _standardError = Math.Sqrt(Math.Abs(_subModel.XXI(ColumnIndex, ColumnIndex)))
                    Else
                        _standardError = Math.Sqrt(Math.Abs(Data.Deviation * _subModel.XXI(ColumnIndex, ColumnIndex)))
                    End If
                    ' Bounds are Beta ± Data.Ceiling × SE, then exponentiated; e.g. Beta 0.5, SE
                    ' 0.2 and Ceiling 2 give 0.1 and 0.9, printed as about 1.105 and 2.460 around
                    ' an odds ratio of 1.649.
                    If _standardError > 0 Then
                        BottomMargin = _subModel.Beta(ColumnIndex) - Data.Ceiling * _standardError
                        Offset = _subModel.Beta(ColumnIndex) + Data.Ceiling * _standardError
                        ' Each bound is checked against 100 on its own, so one side can be
                        ' exponentiated while the other falls back to -1.7E+308.
                        If BottomMargin < 100 Then
                            BottomMargin = Math.Exp(BottomMargin)
                        Else
                            BottomMargin = -1.7E+308
                        End If
                        If Offset < 100 Then
                            Offset = Math.Exp(Offset)
                        Else
                            Offset = -1.7E+308
                        End If
                        _rowValues(4) = ValueFormatter.FormatValue(BottomMargin, FormatStrings(1))
                        _rowValues(5) = ValueFormatter.FormatValue(Offset, FormatStrings(1))
                    Else
                        _rowValues(4) = -1.7E+308
                        _rowValues(5) = -1.7E+308
                    End If
                End If


                ' Labels longer than Data.Levels go on a line of their own, and the numbers follow
                ' on the next row with an empty first cell.
                If Len(_rowValues(1)) > Data.Levels Then
                    ReportPrinter.WriteCells(_rowValues(1), 0, _sheet)
                    ReportPrinter.WriteRow("", 0, _rowValues(2), OutputFlags, _rowValues(3), OutputFlags, _rowValues(4), OutputFlags, _rowValues(5), OutputFlags, _sheet)
                Else
                    ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), OutputFlags, _rowValues(3), OutputFlags, _rowValues(4), OutputFlags, _rowValues(5), OutputFlags, _sheet)
                End If

                ' A full page or the last X resets the counter and adds a blank line, so the next
                ' X (if any) starts with fresh headings.
                If _linesOnPage = ReportSettings.PageLayout.PageLimit Or ColumnIndex = _subModel.NumActiveXs Then
                    _linesOnPage = 0
                    ReportPrinter.WriteBlankLine(_sheet)
                End If
            Next

        End Sub

        ''' <summary>
        ''' Writes the title block with ruler 13, the section title and four header rows of six
        ''' columns. The (1,1) formatting stays on for these rows and is turned off with (0,0)
        ''' afterwards.
        ''' </summary>
        Private Sub WriteTitleSection()

            _sheet.TitleRuler = _rulers(13)
            ReportPrinter.WriteTitleBlock(_sheet)
            ReportPrinter.ApplyTabStops(_rulers(13), _sheet)
            ReportPrinter.ApplyFormatting(_sheet, 1, 1)
            ReportPrinter.WriteSectionTitle(StringTable.GetString(866320), 0, _sheet)
            ReportPrinter.ApplyFormatting(_sheet, 1, 1)

            ReportPrinter.WriteRow("", 0, "", 0, "", 0, StringTable.GetString(959378), 0, "", 0, "", 0, _sheet)
            ReportPrinter.WriteRow("", 0, "", 0, "", 0, StringTable.GetString(959395), 0, "", 0, "", 0, _sheet)
            ReportPrinter.WriteRow(StringTable.GetString(799489), 0, "", 0, "", 0, StringTable.GetString(950567), 0, StringTable.GetString(799954), 0, "", 0, _sheet)

            ReportPrinter.WriteRow(StringTable.GetString(853160), 0, StringTable.GetString(797856), 0, StringTable.GetString(950567), 0, StringTable.GetString(959416), 0, StringTable.GetString(799963), 0, "", 0, _sheet)


            ReportPrinter.ApplyFormatting(_sheet, 0, 0)

        End Sub

        ''' <summary>
        ''' Writes NumTerms + 1 rows. When Intercept is 1, the first row reports the intercept from
        ''' Data.Variance, and the extra last row reports the whole model from Data.Lower and
        ''' _subModel.NumActiveXs.
        ''' </summary>
        Private Sub WriteTermReport()

            ReportPrinter.AddSectionEntry(36, 36, _sectionCount, Sections)

            ReportSettings.PageLayout.OutputWidth = 7 + Data.ModelType.NumTerms
            _linesOnPage = 0
            _sheet.FirstSectionTitle = 1 'These are the title IDs  for the first subsection title

            ' _termIndex is a class field, so its value after the loop remains visible to the
            ' other members of the class.
            For _termIndex = 1 To Data.ModelType.NumTerms + 1
                If _linesOnPage = 0 Then
                    WriteTitleSection()
                End If
                _linesOnPage += 1

                ReDim _rowValues(6)
                ' When Intercept is not 1, term 1 falls through to the general branch and gets a
                ' statistic and p-value like any other term.
                If _termIndex = 1 And Data.ModelType.Intercept = 1 Then
                    MaxEffect = Data.ModelType.Terms(_termIndex).NumDF
                    _rowValues(1) = StringTable.GetString(352854)

                    _rowValues(2) = MaxEffect
                    ' Only the name, degrees of freedom and -2 × log-likelihood are filled in
                    ' here; columns 4 to 6 stay at their cleared values.
                    _rowValues(3) = ValueFormatter.FormatValue(-2 * Data.Variance, FormatStrings(6))
                Else
                    If _termIndex = Data.ModelType.NumTerms + 1 Then
                        _rowValues(1) = StringTable.GetString(951032)
                        MaxEffect = _subModel.NumActiveXs
                        _rowValues(2) = MaxEffect
                        _rowValues(3) = ValueFormatter.FormatValue(-2 * Data.Lower, FormatStrings(6))
                    Else
                        MaxEffect = Data.ModelType.Terms(_termIndex).NumDF
                        _rowValues(1) = Data.ModelType.Terms(_termIndex).NameCase
                        _rowValues(2) = MaxEffect
                        _rowValues(3) = ValueFormatter.FormatValue(-2 * Data.ModelType.Terms(_termIndex).LogLike, FormatStrings(6))
                        ' The statistic is twice the absolute log-likelihood gap to Data.Lower,
                        ' and the p-value is its upper chi-square tail; e.g. LogLike -120, Lower
                        ' -115 and 2 DF give 10 and 1 - (1 - e^-5) ≈ 0.0067.
                        AlphaLevel = 2 * Math.Abs(Data.ModelType.Terms(_termIndex).LogLike - Data.Lower)
                        SecondMoment = 1 - NormalDistribution.ChiSquareCdf(AlphaLevel, MaxEffect)
                        _rowValues(4) = ValueFormatter.FormatValue(AlphaLevel, FormatStrings(3))
                        _rowValues(5) = ValueFormatter.FormatValue(SecondMoment, FormatStrings(5))


                    End If
                End If

                ' _rowValues(6) is never assigned in this method, so the sixth column is always
                ' written from its cleared value.
                If Len(_rowValues(1)) > Data.Levels Then
                    ReportPrinter.WriteCells(_rowValues(1), 0, _sheet)
                    ReportPrinter.WriteRow("", 0, _rowValues(2), 0, _rowValues(3), OutputFlags, _rowValues(4), OutputFlags, _rowValues(5), OutputFlags, _rowValues(6), OutputFlags, _sheet)
                Else
                    ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), OutputFlags, _rowValues(3), OutputFlags, _rowValues(4), OutputFlags, _rowValues(5), OutputFlags, _rowValues(6), OutputFlags, _sheet)
                End If

                ' The counter is reset only while _termIndex is below NumTerms, so the last two
                ' rows never start a new heading block. Unlike WriteXReport, no blank line is
                ' written at a page break.
                If _linesOnPage = ReportSettings.PageLayout.PageLimit And _termIndex < Data.ModelType.NumTerms Then
                    _linesOnPage = 0
                End If


            Next

            ' After all rows, one blank line, a closing text line from the string table and
            ' another blank line end the section, reusing _rowValues(1) as a scratch cell.
            ReportPrinter.WriteBlankLine(_sheet)

            _rowValues(1) = StringTable.GetString(1113087)
            ReportPrinter.WriteCells(_rowValues(1), 0, _sheet)
            ReportPrinter.WriteBlankLine(_sheet)

        End Sub

    End Class
End Namespace
