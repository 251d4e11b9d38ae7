' Writes a report section with one row per active X of _subModel. Each row holds the label, the
' beta estimate, its standard error, the squared ratio of beta to that error, the upper-tail
' chi-square probability of that ratio with one degree of freedom, and lower and upper bounds at
' beta minus and plus Data.Ceiling times the error. _linesOnPage counts rows on the current page.
' It decides when the title block and the three header rows are repeated, and when a footer
' showing Data.Deviation closes the page.
Namespace Reporting
    Partial Friend NotInheritable Class ReportBuilder13

        Private Sub WriteBetaReport()
            ' Punches out the beta estimates with asymptotic SEs.
            ReportSettings.PageLayout.OutputWidth = (7 + _subModel.NumActiveXs)
            _linesOnPage = 0
            ReportPrinter.AddSectionEntry(4, 4, _sectionCount, Sections)
            _sheet.FirstSectionTitle = 1
            For ColumnIndex = 1 To _subModel.NumActiveXs
                ' A count of zero marks a fresh page, both on the first pass and after each footer
                ' reset, so every page gets its own headers.
                If _linesOnPage = 0 Then
                    _sheet.TitleRuler = _rulers(1)
                    ReportPrinter.WriteTitleBlock(_sheet)
                    ProgressReporter.DoEvents()

                    ReportPrinter.ApplyTabStops(_rulers(1), _sheet)

                    Call ReportPrinter.ApplyFormatting(_sheet, 1, 1)

                    ReportPrinter.WriteSectionTitle(StringTable.GetString(865809), 0, _sheet)

                    ReportPrinter.ApplyTabStops(_rulers(3), _sheet)

                    ReportPrinter.WriteRow("", 0, StringTable.GetString(201726), 0, "", 0, StringTable.GetString(1183919), 0, "", 0, StringTable.GetString(416322) + Data.Method + StringTable.GetString(29085), 0, StringTable.GetString(416393) + Data.Method + StringTable.GetString(29085), 0, _sheet)
                    ReportPrinter.WriteRow(StringTable.GetString(830266), 0, StringTable.GetString(821983), 0, StringTable.GetString(128886), 0, StringTable.GetString(1183932), 0, StringTable.GetString(799954), 0, StringTable.GetString(840363), 0, StringTable.GetString(840363), 0, _sheet)
                    ReportPrinter.WriteRow(StringTable.GetString(340341), 0, StringTable.GetString(949562), 0, StringTable.GetString(340974), 0, StringTable.GetString(1183943), 0, StringTable.GetString(799963), 0, StringTable.GetString(823061), 0, StringTable.GetString(823061), 0, _sheet)

                    ReportPrinter.ApplyFormatting(_sheet, 0, 0)
                End If

                _linesOnPage = (_linesOnPage + 1)
                ' ReDim clears the previous row. Index 0 is left unused, and cells 1 to 7 map to
                ' the seven printed columns.
                ReDim _rowValues(7)
                _rowValues(1) = Data.ModelType.df(_subModel.IXD(ColumnIndex)).Label

                _rowValues(2) = ValueFormatter.FormatValue(_subModel.Beta(ColumnIndex), FormatStrings(1))

                ' When Data.Cycles is zero, the error is the square root of the diagonal entry of
                ' XXI. Otherwise that entry is first scaled by Data.Deviation. For example, a
                ' diagonal of 0.04 and a deviation of 4 give sqrt(0.16) = 0.4. Abs keeps Sqrt from
                ' receiving a negative value.
                If (Data.Cycles = 0) Then
                    _standardError = Math.Sqrt(Math.Abs(_subModel.XXI(ColumnIndex, ColumnIndex)))
                Else
                    _standardError = Math.Sqrt(Math.Abs(Data.Deviation * _subModel.XXI(ColumnIndex, ColumnIndex)))
                End If

                _rowValues(3) = ValueFormatter.FormatValue(_standardError, FormatStrings(4))

                ' For example, beta 0.8 with error 0.4 gives AlphaLevel 4 and BetaLevel about
                ' 0.0455. With Ceiling 1.96 the bounds are 0.016 and 1.584.
                If (_standardError > 0.0) Then
                    AlphaLevel = (_subModel.Beta(ColumnIndex) / _standardError) ^ 2
                    BetaLevel = 1.0 - NormalDistribution.ChiSquareCdf(AlphaLevel, 1.0)

                    _rowValues(6) = ValueFormatter.FormatValue(_subModel.Beta(ColumnIndex) - (Data.Ceiling * _standardError), FormatStrings(1))
                    _rowValues(7) = ValueFormatter.FormatValue(_subModel.Beta(ColumnIndex) + (Data.Ceiling * _standardError), FormatStrings(1))
                Else
                    ' A zero error would make the ratio divide by zero, so -1.7E+308 is stored in
                    ' place of each statistic and bound.
                    AlphaLevel = -1.7E+308
                    BetaLevel = -1.7E+308

                    _rowValues(6) = -1.7E+308
                    _rowValues(7) = -1.7E+308

                End If

                _rowValues(4) = ValueFormatter.FormatValue(AlphaLevel, FormatStrings(3))
                _rowValues(5) = ValueFormatter.FormatValue(BetaLevel, FormatStrings(5))


                ' Display output line
                If (Len(_rowValues(1)) > Data.Levels) Then
                    ' A label longer than Data.Levels is printed on its own line. The values then
                    ' follow on the next row with an empty first cell.
                    ReportPrinter.WriteCells(_rowValues(1), 0, _sheet)
                    ReportPrinter.WriteRow("", 0, _rowValues(2), OutputFlags, _rowValues(3), OutputFlags, _rowValues(4), OutputFlags, _rowValues(5), OutputFlags, _rowValues(6), OutputFlags, _rowValues(7), OutputFlags, _sheet)
                Else
                    ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), OutputFlags, _rowValues(3), OutputFlags, _rowValues(4), OutputFlags, _rowValues(5), OutputFlags, _rowValues(6), OutputFlags, _rowValues(7), OutputFlags, _sheet)
                End If

                ' The footer is written when the page limit is reached or after the last X.
                ' Resetting the count makes the next row start a new page with fresh headers.
                If ((_linesOnPage = ReportSettings.PageLayout.PageLimit) Or (ColumnIndex = _subModel.NumActiveXs)) Then
                    _linesOnPage = 0
                    ReportPrinter.WriteCells(StringTable.GetString(1183703), 0, "", 0, ValueFormatter.FormatValue(Data.Deviation, FormatStrings(6)), OutputFlags, _sheet)
                    ReportPrinter.WriteBlankLine(_sheet)
                End If

            Next
        End Sub
    End Class
End Namespace
