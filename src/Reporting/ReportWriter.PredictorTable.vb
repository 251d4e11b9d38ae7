' Writes the predictor table of a report, with one row per active predictor of the submodel: its
' label, coefficient, standard error, Wald chi-square, p-value and interval bounds. Page headers
' are written whenever the line counter is zero. Page footers are written when the counter reaches
' the page limit or the last predictor is written, and they reset the counter to zero. The counter
' is therefore the only state that ties a header to its footer.
Namespace Reporting
    Partial Friend NotInheritable Class ReportWriter

        Private Sub WriteReport()
            ' The output width grows with the predictor count, so 3 active predictors give a width
            ' of 10.
            ReportSettings.PageLayout.OutputWidth = 7 + _subModel.NumActiveXs
            ' Starting the counter at zero makes the first pass of the loop write the title and
            ' column headings.
            _linesOnPage = 0
            Call ReportPrinter.AddSectionEntry(4, 4, _sectionCount, _sections)

            Header.FirstSectionTitle = 1
            For ActiveIndex = 1 To _subModel.NumActiveXs
                ' A zero counter means a new page, so the title block and the three heading rows
                ' are written again before the next data row.
                If _linesOnPage = 0 Then
                    Header.TitleRuler = _rulers(1)
                    Call ReportPrinter.WriteTitleBlock(Header)
                    Call ProgressReporter.DoEvents()

                    Call ReportPrinter.ApplyTabStops(_rulers(1), Header)
                    Call ReportPrinter.ApplyFormatting(Header, 1, 1)
                    Call ReportPrinter.WriteSectionTitle(StringTable.GetString(584027), 0, Header)
                    Call ReportPrinter.WriteBlankLine(Header)
                    Call ReportPrinter.ApplyTabStops(_rulers(3), Header)
                    Call ReportPrinter.WriteRow("", 0, StringTable.GetString(201726), 0,
                        StringTable.GetString(128886), 0, StringTable.GetString(1183919), 0,
                        "", 0, StringTable.GetString(416322) & _model.Method & StringTable.GetString(29085), 0,
                        StringTable.GetString(416393) & _model.Method & StringTable.GetString(29085), 0, Header)
                    Call ReportPrinter.WriteRow(StringTable.GetString(830266), 0, StringTable.GetString(821983), 0,
                        StringTable.GetString(340974), 0, StringTable.GetString(1184329), 0,
                        StringTable.GetString(799954), 0, StringTable.GetString(840363), 0,
                        StringTable.GetString(840363), 0, Header)
                    Call ReportPrinter.WriteRow(StringTable.GetString(340341), 0, StringTable.GetString(899406), 0,
                        StringTable.GetString(899415), 0, StringTable.GetString(951528), 0,
                        StringTable.GetString(799963), 0, StringTable.GetString(823061), 0,
                        StringTable.GetString(823061), 0, Header)
                    Call ReportPrinter.ApplyFormatting(Header, 0, 0)
                End If
                _linesOnPage = _linesOnPage + 1

                ' The array is reallocated for each predictor, so no cell from the previous row
                ' carries over.
                ReDim RowValues(7)
                RowValues(1) = _model.ModelType.df(_subModel.IXD(ActiveIndex)).Label
                RowValues(2) = ValueFormatter.FormatValue(_subModel.Beta(ActiveIndex), _formatStrings(1))

                ' Find Standard Error
                If _model.Cycles = 0 Then
                    ' The standard error is the square root of the diagonal entry of XXI for this
                    ' predictor. Abs keeps Sqrt away from a negative entry. When Cycles is
                    ' nonzero, the entry is first scaled by Deviation.
                    Root = Math.Sqrt(Math.Abs(_subModel.XXI(ActiveIndex, ActiveIndex)))
                Else
                    Root = Math.Sqrt(Math.Abs(_model.Deviation * _subModel.XXI(ActiveIndex, ActiveIndex)))
                End If
                RowValues(3) = ValueFormatter.FormatValue(Root, _formatStrings(4))

                ' A zero standard error would divide by zero, so the statistic, the p-value and
                ' both bounds are set to the sentinel -1.7E+308 instead.
                If Root > 0.0# Then
                    ' The statistic is (beta/SE)^2. For example, beta 0.6 and SE 0.2 give 9, and 1
                    ' minus the chi-square CDF with 1 degree of freedom gives about 0.0027. With
                    ' Ceiling 2, the bounds are 0.2 and 1.0.
                    LogLikeDifference = (_subModel.Beta(ActiveIndex) / Root) ^ 2
                    _chiSquarePValue = 1.0# - NormalDistribution.ChiSquareCdf(LogLikeDifference, 1.0#)
                    RowValues(6) = ValueFormatter.FormatValue(_subModel.Beta(ActiveIndex) - _model.Ceiling * Root, _formatStrings(1))
                    RowValues(7) = ValueFormatter.FormatValue(_subModel.Beta(ActiveIndex) + _model.Ceiling * Root, _formatStrings(1))
                Else
                    LogLikeDifference = -1.7E+308
                    _chiSquarePValue = -1.7E+308
                    RowValues(6) = -1.7E+308
                    RowValues(7) = -1.7E+308
                End If

                RowValues(4) = ValueFormatter.FormatValue(LogLikeDifference, _formatStrings(3))
                RowValues(5) = ValueFormatter.FormatValue(_chiSquarePValue, _formatStrings(5))

                '..if label must be split
                If Len(RowValues(1)) > _model.Levels Then
                    Call ReportPrinter.WriteCells(RowValues(1), 0, Header)
                    Call ReportPrinter.WriteRow("", 0, RowValues(2), FieldWidth,
                        RowValues(3), FieldWidth, RowValues(4), FieldWidth, RowValues(5), FieldWidth,
                        RowValues(6), FieldWidth, RowValues(7), FieldWidth, Header)
                Else
                    Call ReportPrinter.WriteRow(RowValues(1), 0, RowValues(2), FieldWidth,
                        RowValues(3), FieldWidth, RowValues(4), FieldWidth, RowValues(5), FieldWidth,
                        RowValues(6), FieldWidth, RowValues(7), FieldWidth, Header)
                End If

                ' A footer with the formatted Deviation closes the page. Resetting the counter
                ' makes the next predictor start a new page with fresh headings.
                If _linesOnPage = ReportSettings.PageLayout.PageLimit Or ActiveIndex = _subModel.NumActiveXs Then
                    _linesOnPage = 0
                    Call ReportPrinter.WriteCells(StringTable.GetString(1183703), 0, "", 0,
                        ValueFormatter.FormatValue(_model.Deviation, _formatStrings(6)), FieldWidth, Header)
                    Call ReportPrinter.WriteSectionBreaks(Header)
                End If
            Next ActiveIndex

        End Sub

    End Class
End Namespace
