' Writes a per-observation regression prediction table into _document, with one printed row for
' each observation that qualifies. GenerateReport walks the observations in order and calls
' RegressionEngine2.ComputePrediction to fill CurrentObservation for each one. PageIndex then
' picks one of three layouts: limits for the mean, prediction limits, or residuals. State is
' shared with the rest of the class through _panel, _options, _document, _rulers, _rowValues,
' _rowCounter and _linesOnPage, and the header rows are written again whenever _linesOnPage has
' been reset to zero.
Namespace Reporting
Partial Friend NotInheritable Class BoxPlotDataBuilder

    Private Sub GenerateReport()

        With _panel
            NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(587485))
        End With

        ' Returns without writing any table when the observation count is above
        ' ReportSettings.MaxRows, after the opening note has already been appended to the notes
        ' box.
        If (_options.Nobs > ReportSettings.MaxRows) Then Exit Sub

        ' Width grows with the observation count but is capped at a third of PageLimit: 20
        ' observations with a PageLimit of 300 give min(24, 100) = 24, while 500 observations give
        ' 100.
        ReportSettings.PageLayout.OutputWidth = System.Math.Min(4 + _options.Nobs, ReportSettings.PageLayout.PageLimit / 3)

        _linesOnPage = 0

        _document.FirstSectionTitle = 1

        Dim RowCount As Integer = 0
        Dim RowLimit As Integer
        ' AllRows sets the row cap here and, further down, which rows are listed. Values 0 and 1
        ' allow every observation, 2 caps at 50, 3 at 100, and any other value, negatives
        ' included, at 500.
        Select Case _options.AllRows
            Case 0, 1
                RowLimit = _options.Nobs
            Case 2
                RowLimit = 50
            Case 3
                RowLimit = 100
            Case Else
                RowLimit = 500
        End Select

        For RowIndex = 1 To _options.Nobs
            ' On every 100th observation the loop yields to pending UI events and appends a
            ' progress note built from the current index and the total, so rows 100, 200 and so on
            ' each add one note.
            If RowIndex Mod 100 = 0 Then
                ProgressReporter.DoEvents()
                With _panel
                    NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(906080) & RowIndex & StringTable.GetString(325985) & _options.Nobs)
                End With
            End If

            ' The used flag is passed to ComputePrediction, which fills CurrentObservation, and
            ' its absolute value is printed in the first column.
            RowUsedFlag = _options.A.RowUsed(RowIndex)
            RegressionEngine2.ComputePrediction(RowUsedFlag, CurrentObservation, _options)

            ' The array is reallocated for each observation with indices 0 to 7, so any column the
            ' chosen case does not assign keeps its default value instead of the previous row's
            ' text.
            ReDim _rowValues(7)
            ' Case 1 prints the standard error and the lower and upper limits from MeanLimits,
            ' case 2 the same columns from PredLimits, and case 3 the residual, a percentage and
            ' the square root of the variance. Any other PageIndex prints nothing for the row.
            Select Case PageIndex

                Case 1
                    ' With AllRows below 1, only observations whose ActualY equals -1.7E+308 are
                    ' listed; with AllRows of 1 or more, every observation is listed.
                    If _options.AllRows >= 1 Or CurrentObservation.ActualY = -1.7E+308 Then
                        RowCount += 1
                        ' RowCount counts listed rows only, and going past RowLimit leaves the
                        ' whole loop. With AllRows of 2 and 80 observations, the 51st listed row
                        ' ends the table after 50 rows, and control still reaches
                        ' WriteSectionBreaks.
                        If RowCount > RowLimit Then Exit For

                        ' A zero line count starts a new page section, so the title block, the
                        ' section heading and three header rows are written before this data row.
                        If _linesOnPage = 0 Then

                            _document.TitleRuler = _rulers(2)
                            ReportPrinter.WriteTitleBlock(_document)
                            ReportPrinter.ApplyTabStops(_rulers(1), _document)

                            ReportPrinter.ApplyFormatting(_document, 1, 1)
                            ReportPrinter.WriteSectionHeader(StringTable.GetString(863587), "", 0, _document)
                            ReportPrinter.WriteBlankLine(_document)

                            Dim TR2 As ReportTypes.RulerType
                            ' The ruler has seven positions, 0.5 through 7.0, which the header
                            ' rows and the data rows that follow are laid out on.
                            ReportPrinter.SetRulerSixTabStops(TR2, 7, 0.5#, 1.75, 3#, 4.25, 5.5, 6.75, 7.0#, 0, 1, 1, 1, 1, 1, 1)

                            ReportPrinter.ApplyTabStops(TR2, _document)

                            ReportPrinter.ApplyFormatting(_document, 1, 0)

                            ' The two limit headings join string-table text with ConfLevelStr, so
                            ' the confidence level appears in the column titles.
                            ReportPrinter.WriteRow("", 0, "", 0, "", 0, StringTable.GetString(128886), 0, StringTable.GetString(416322) + _options.ConfLevelStr + StringTable.GetString(29085), 0, StringTable.GetString(416393) + _options.ConfLevelStr + StringTable.GetString(29085), 0, _document)

                            ReportPrinter.WriteRow("", 0, StringTable.GetString(804620), 0, StringTable.GetString(568862), 0, StringTable.GetString(906141), 0, StringTable.GetString(847078), 0, StringTable.GetString(847078), 0, _document)
                            ReportPrinter.WriteRow(StringTable.GetString(553675), 0, _options.Mdl.VLab(_options.YPos), 0, _options.Mdl.VLab(_options.YPos), 0, StringTable.GetString(568862), 0, StringTable.GetString(797841), 0, StringTable.GetString(797841), 0, _document)

                            ReportPrinter.ApplyFormatting(_document, 0, 0)
                        End If
                        _linesOnPage += 1

                        _rowValues(1) = Math.Abs(RowUsedFlag)

                        _rowValues(2) = ValueFormatter.FormatValue(CurrentObservation.ActualY, _options.Fmt(14))

                        _rowValues(3) = ValueFormatter.FormatValue(CurrentObservation.Pred.Estimate, _options.Fmt(14))
                        _rowValues(4) = ValueFormatter.FormatValue(CurrentObservation.Pred.MeanLimits.SE, _options.Fmt(11))

                        _rowValues(5) = ValueFormatter.FormatValue(CurrentObservation.Pred.MeanLimits.Lower, _options.Fmt(14))
                        _rowValues(6) = ValueFormatter.FormatValue(CurrentObservation.Pred.MeanLimits.Upper, _options.Fmt(14))

                        ReportPrinter.WriteRow(_rowValues(1), _rowCounter, _rowValues(2), _rowCounter, _rowValues(3), _rowCounter, _rowValues(4), _rowCounter, _rowValues(5), _rowCounter, _rowValues(6), _rowCounter, _document)
                    End If


                ' Same layout as case 1, with the heading and the last header labels changed and
                ' all three statistics read from PredLimits instead of MeanLimits.
                Case 2
                    If _options.AllRows >= 1 Or CurrentObservation.ActualY = -1.7E+308 Then
                        RowCount += 1
                        If RowCount > RowLimit Then Exit For

                        If _linesOnPage = 0 Then

                            _document.TitleRuler = _rulers(2)
                            ReportPrinter.WriteTitleBlock(_document)
                            ReportPrinter.ApplyTabStops(_rulers(1), _document)

                            ReportPrinter.ApplyFormatting(_document, 1, 1)
                            ReportPrinter.WriteSectionHeader(StringTable.GetString(863684), "", 0, _document)
                            ReportPrinter.WriteBlankLine(_document)

                            Dim TR2 As ReportTypes.RulerType
                            ReportPrinter.SetRulerSixTabStops(TR2, 7, 0.5#, 1.75, 3#, 4.25, 5.5, 6.75, 7.0#, 0, 1, 1, 1, 1, 1, 1)
                            ReportPrinter.ApplyTabStops(TR2, _document)

                            ReportPrinter.ApplyFormatting(_document, 1, 0)

                            ReportPrinter.WriteRow("", 0, "", 0, "", 0, StringTable.GetString(128886), 0, StringTable.GetString(416322) + _options.ConfLevelStr + StringTable.GetString(29085), 0, StringTable.GetString(416393) + _options.ConfLevelStr + StringTable.GetString(29085), 0, _document)

                            ReportPrinter.WriteRow("", 0, StringTable.GetString(804620), 0, StringTable.GetString(568862), 0, StringTable.GetString(906141), 0, StringTable.GetString(906158), 0, StringTable.GetString(906158), 0, _document)
                            ReportPrinter.WriteRow(StringTable.GetString(553675), 0, _options.Mdl.VLab(_options.YPos), 0, _options.Mdl.VLab(_options.YPos), 0, StringTable.GetString(568862), 0, StringTable.GetString(863793), 0, StringTable.GetString(863793), 0, _document)

                            ReportPrinter.ApplyFormatting(_document, 0, 0)
                        End If
                        _linesOnPage += 1

                        _rowValues(1) = Math.Abs(RowUsedFlag)
                        _rowValues(2) = ValueFormatter.FormatValue(CurrentObservation.ActualY, _options.Fmt(14))
                        _rowValues(3) = ValueFormatter.FormatValue(CurrentObservation.Pred.Estimate, _options.Fmt(14))
                        _rowValues(4) = ValueFormatter.FormatValue(CurrentObservation.Pred.PredLimits.SE, _options.Fmt(11))

                        _rowValues(5) = ValueFormatter.FormatValue(CurrentObservation.Pred.PredLimits.Lower, _options.Fmt(14))
                        _rowValues(6) = ValueFormatter.FormatValue(CurrentObservation.Pred.PredLimits.Upper, _options.Fmt(14))

                        ReportPrinter.WriteRow(_rowValues(1), _rowCounter, _rowValues(2), _rowCounter, _rowValues(3), _rowCounter, _rowValues(4), _rowCounter, _rowValues(5), _rowCounter, _rowValues(6), _rowCounter, _document)
                    End If

                ' In the residual layout, column 4 holds the residual, column 5 the percentage
                ' computed below and column 6 the square root of the variance, each filled only
                ' under its own condition.
                Case 3
                    If _options.AllRows >= 1 Or CurrentObservation.ActualY = -1.7E+308 Then
                        RowCount += 1
                        If RowCount > RowLimit Then Exit For

                        If _linesOnPage = 0 Then

                            _document.TitleRuler = _rulers(2)
                            ReportPrinter.WriteTitleBlock(_document)
                            ReportPrinter.ApplyTabStops(_rulers(1), _document)

                            ReportPrinter.ApplyFormatting(_document, 1, 1)
                            ReportPrinter.WriteSectionHeader(StringTable.GetString(658971), "", 0, _document)
                            ReportPrinter.WriteBlankLine(_document)

                            Dim TR2 As ReportTypes.RulerType
                            ReportPrinter.SetRulerSixTabStops(TR2, 7, 0.5#, 1.75, 3#, 4.25, 5.5, 6.75, 7.0#, 0, 1, 1, 1, 1, 1, 1)
                            ReportPrinter.ApplyTabStops(TR2, _document)

                            ReportPrinter.ApplyFormatting(_document, 1, 0)

                            ReportPrinter.WriteRow("", 0, "", 0, "", 0, "", 0, StringTable.GetString(100909), 0, StringTable.GetString(841802), 0, _document)

                            ReportPrinter.WriteRow("", 0, StringTable.GetString(804620), 0, StringTable.GetString(568862), 0, "", 0, StringTable.GetString(804509), 0, StringTable.GetString(906181), 0, _document)
                            ReportPrinter.WriteRow(StringTable.GetString(553675), 0, _options.Mdl.VLab(_options.YPos), 0, _options.Mdl.VLab(_options.YPos), 0, StringTable.GetString(57007), 0, StringTable.GetString(340974), 0, StringTable.GetString(906196), 0, _document)

                            ReportPrinter.ApplyFormatting(_document, 0, 0)
                        End If
                        _linesOnPage += 1

                        _rowValues(1) = Math.Abs(RowUsedFlag)
                        _rowValues(2) = ValueFormatter.FormatValue(CurrentObservation.ActualY, _options.Fmt(14))
                        _rowValues(3) = ValueFormatter.FormatValue(CurrentObservation.Pred.Estimate, _options.Fmt(14))
                        _rowValues(4) = ValueFormatter.FormatValue(CurrentObservation.Pred.Residual, _options.Fmt(14))
                        ' The square-root column is filled only for a variance of zero or more.
                        ' For example, 6.25 gives 2.5, formatted with Fmt(6); a negative variance
                        ' leaves column 6 at its default.
                        If CurrentObservation.Pred.Variance >= 0 Then _rowValues(6) = ValueFormatter.FormatValue(Math.Sqrt(Math.Abs(CurrentObservation.Pred.Variance)), _options.Fmt(6))
                        ' Percent variation is |Residual / ActualY| * 100, e.g. 2.5 / 50 gives
                        ' 5. It is skipped when the prediction is within Epsilon of zero or either
                        ' value is -1.7E+308, leaving column 5 blank.
                        If Math.Abs(CurrentObservation.ActualY) > ReportSettings.Epsilon And CurrentObservation.ActualY <> -1.7E+308 And CurrentObservation.Pred.Residual <> -1.7E+308 Then
                            ' The slot first holds the raw percentage and is then replaced by its
                            ' formatted text.
                            _rowValues(5) = Math.Abs(CurrentObservation.Pred.Residual / CurrentObservation.ActualY) * 100.0#
                            _rowValues(5) = ValueFormatter.FormatValue(_rowValues(5), _options.Fmt(7))
                        End If

                        ReportPrinter.WriteRow(_rowValues(1), _rowCounter, _rowValues(2), _rowCounter, _rowValues(3), _rowCounter, _rowValues(4), _rowCounter, _rowValues(5), _rowCounter, _rowValues(6), _rowCounter, _document)
                    End If

            End Select

            ' The line count returns to zero when the current page reaches PageLimit or at the
            ' last observation, so the next listed row begins with a new title block and headers.
            If ReportSettings.PageLayout.CurrentPage = ReportSettings.PageLayout.PageLimit Or RowIndex = _options.Nobs Then
                _linesOnPage = 0
            End If


        Next RowIndex


        ' Runs after the loop finishes normally or after an early Exit For at the row limit, but
        ' not when the MaxRows check has already returned.
        ReportPrinter.WriteSectionBreaks(_document)

    End Sub


End Class
End Namespace
