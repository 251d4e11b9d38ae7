' Builds the per-observation table of a regression report for one of five layouts chosen by
' _rulerCount. FillReportTable first checks the table size against a row cap, registers a section
' entry and picks a line limit. It then walks every observation, has RegressionEngine2 compute
' that row's prediction into _currentRow, and prints a formatted line when the row passes the
' layout's filter. Header blocks are written whenever the shared _linesOnPage counter is zero. The
' counter is reset when the page limit or the last observation is reached, and the section is
' closed once the loop ends.
Namespace Reporting

    Partial Friend NotInheritable Class ReportBuilder5

        Private Sub FillReportTable()
            'This routine prints the report table, one line per observation.

            Dim ruler1, ruler2, ruler3, ruler4 As ReportTypes.RulerType
            Dim lineCount, maxLines As Integer

            ' The note is appended before the size check, so it shows even when the routine then
            ' exits without printing anything.
            NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(587485))

            ' Layout 5 weighs each observation by WCut. For example, 400 observations with WCut 3
            ' and MaxRows 1000 give 1200, so the routine exits before adding a section entry or
            ' writing any output.
            If _rulerCount = 5 Then
                If (_model.Nobs * _model.Rob.WCut > ReportSettings.MaxRows) Then Exit Sub
            Else
                If (_model.Nobs > ReportSettings.MaxRows) Then Exit Sub
            End If

            ' The output width grows with the observation count, so 50 observations give a width
            ' of 54.
            ReportSettings.PageLayout.OutputWidth = 4 + _model.Nobs

            ' Starting at zero makes the first printed row write the title and column headers.
            _linesOnPage = 0

            ' Each layout registers its own section entry pair; a _rulerCount outside 1 to 5
            ' registers none.
            Select Case _rulerCount
                Case 1
                    ReportPrinter.AddSectionEntry(149, 95, _sectionCount, _sectionLists)
                Case 2
                    ReportPrinter.AddSectionEntry(150, 96, _sectionCount, _sectionLists)
                Case 3
                    ReportPrinter.AddSectionEntry(134, 103, _sectionCount, _sectionLists)
                Case 4
                    ReportPrinter.AddSectionEntry(151, 106, _sectionCount, _sectionLists)
                Case 5
                    ReportPrinter.AddSectionEntry(172, 172, _sectionCount, _sectionLists)
            End Select

            ' Only a zero flag is replaced; any other value set by the caller is kept.
            If _model.DfBetasFlag = 0 Then _model.DfBetasFlag = 2

            'Print the header lines.
            _header.FirstSectionTitle = 1
            lineCount = 0

            ' maxLines caps how many qualifying rows are printed. AllRows 0 or 1 allows all of
            ' them, 2 allows 50, 3 allows 100, and any other value, including a negative one,
            ' allows 500.
            Select Case _model.AllRows
                Case 0, 1
                    maxLines = _model.Nobs
                Case 2
                    maxLines = 50
                Case 3
                    maxLines = 100
                Case Else
                    maxLines = 500
            End Select

            ' The loop variable is the class field _alphaIndex, so its value is visible to other
            ' members during the loop and remains set after the routine returns.
            For _alphaIndex = 1 To _model.Nobs

                ' Every hundredth observation yields to DoEvents and posts a note with the count
                ' so far. For example, at row 200 of 350 the note shows 200 and 350.
                If (_alphaIndex Mod 100) = 0 Then
                    ProgressReporter.DoEvents()

                    NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(906080) & _alphaIndex & StringTable.GetString(325985) & _model.Nobs)
                End If

                ' Math.Abs is applied to this row number when it is printed, so a value of -17 is
                ' shown as 17.
                _sectionCount2 = _model.A.RowUsed(_alphaIndex)
                ' This call refills _currentRow with the actual value and prediction statistics
                ' for this row; every column below reads from it.
                RegressionEngine2.ComputePrediction(_sectionCount2, _currentRow, _model)

                ' ReDim without Preserve clears all eight slots on every pass. Any column left
                ' unassigned for this row therefore prints empty instead of repeating the previous
                ' row's value.
                ReDim _rowValues(7)

                Select Case _rulerCount
                    Case 1
                        ' With AllRows 0 only rows whose ActualY equals -1.7E+308 are printed;
                        ' AllRows 1 or more prints every row. Or evaluates both sides.
                        If (_model.AllRows >= 1) Or (_currentRow.ActualY = -1.7E+308) Then

                            lineCount = lineCount + 1

                            ' lineCount counts qualifying rows only. With maxLines 50, the 51st
                            ' qualifying row ends the loop, but the section breaks after the loop
                            ' are still written.
                            If (lineCount > maxLines) Then Exit For

                            If _linesOnPage = 0 Then
                                _header.TitleRuler = _rulers(2)
                                ReportPrinter.WriteTitleBlock(_header)
                                ReportPrinter.ApplyTabStops(_rulers(1), _header)

                                ReportPrinter.ApplyFormatting(_header, 1, 1)
                                ReportPrinter.WriteSectionTitle(StringTable.GetString(756942), 0, _header)
                                ReportPrinter.WriteBlankLine(_header)

                                ' The six column stops sit at 0.5 to 7.0 inches, followed by a
                                ' final value of 7.2; the local ruler is rebuilt on each header
                                ' pass.
                                ReportPrinter.SetRulerSixTabStops(ruler1, 7L, 0.5, 2.0, 3.25, 4.5, 5.75, 7.0, 7.2, 0, 1, 1, 1, 1, 1, 1)
                                ReportPrinter.ApplyTabStops(ruler1, _header)

                                ReportPrinter.ApplyFormatting(_header, 1, 0)
                                ReportPrinter.WriteRow("", 0, "", 0, "", 0, StringTable.GetString(128886), 0, _model.ConfLevelStr & StringTable.GetString(912599), 0, _model.ConfLevelStr & StringTable.GetString(912614), 0, _header)
                                ReportPrinter.WriteRow("", 0, StringTable.GetString(804620), 0, StringTable.GetString(844446), 0, StringTable.GetString(906141), 0, StringTable.GetString(847078), 0, StringTable.GetString(847078), 0, _header)
                                ReportPrinter.WriteRow(StringTable.GetString(553675), 0, _model.Mdl.VLab(_model.YPos), 0, _model.Mdl.VLab(_model.YPos), 0, StringTable.GetString(844446), 0, StringTable.GetString(797841), 0, StringTable.GetString(797841), 0, _header)
                                ReportPrinter.ApplyFormatting(_header, 0, 0)
                            End If

                            _linesOnPage = _linesOnPage + 1
                            ' The first column shows the absolute row number, followed by actual,
                            ' residual, standard error and the two mean limits.
                            _rowValues(1) = Math.Abs(_sectionCount2)

                            ' Format statistics
                            _rowValues(2) = ValueFormatter.FormatValue(_currentRow.ActualY, _model.Fmt(14))
                            _rowValues(3) = ValueFormatter.FormatValue(_currentRow.Pred.Residual, _model.Fmt(14))
                            _rowValues(4) = ValueFormatter.FormatValue(_currentRow.Pred.MeanLimits.SE, _model.Fmt(11))
                            _rowValues(5) = ValueFormatter.FormatValue(_currentRow.Pred.MeanLimits.Lower, _model.Fmt(14))
                            _rowValues(6) = ValueFormatter.FormatValue(_currentRow.Pred.MeanLimits.Upper, _model.Fmt(14))

                            'Print this line of the table.
                            ReportPrinter.WriteRow(_rowValues(1), _sectionNumber, _rowValues(2), _sectionNumber, _rowValues(3), _sectionNumber, _rowValues(4), _sectionNumber, _rowValues(5), _sectionNumber, _rowValues(6), _sectionNumber, _header)
                        End If
                    Case 2
                        ' This layout matches layout 1 except that it reports the PredLimits
                        ' values and uses different header strings.
                        If (_model.AllRows >= 1) Or (_currentRow.ActualY = -1.7E+308) Then

                            lineCount = lineCount + 1

                            If (lineCount > maxLines) Then Exit For

                            If _linesOnPage = 0 Then
                                _header.TitleRuler = _rulers(2)
                                ReportPrinter.WriteTitleBlock(_header)
                                ReportPrinter.ApplyTabStops(_rulers(1), _header)

                                ReportPrinter.ApplyFormatting(_header, 1, 1)
                                ReportPrinter.WriteSectionTitle(StringTable.GetString(756942), 0, _header)
                                ReportPrinter.WriteBlankLine(_header)

                                ReportPrinter.SetRulerSixTabStops(ruler2, 7L, 0.5, 2.0, 3.25, 4.5, 5.75, 7.0, 7.2, 0, 1, 1, 1, 1, 1, 1)
                                ReportPrinter.ApplyTabStops(ruler2, _header)

                                ReportPrinter.ApplyFormatting(_header, 1, 0)
                                ReportPrinter.WriteRow("", 0, "", 0, "", 0, StringTable.GetString(128886), 0, _model.ConfLevelStr & StringTable.GetString(29085), 0, _model.ConfLevelStr & StringTable.GetString(29085), 0, _header)
                                ReportPrinter.WriteRow("", 0, StringTable.GetString(804620), 0, StringTable.GetString(844446), 0, StringTable.GetString(906141), 0, StringTable.GetString(84070), 0, StringTable.GetString(84133), 0, _header)
                                ReportPrinter.WriteRow(StringTable.GetString(553675), 0, _model.Mdl.VLab(_model.YPos), 0, _model.Mdl.VLab(_model.YPos), 0, StringTable.GetString(844446), 0, StringTable.GetString(823061), 0, StringTable.GetString(823061), 0, _header)
                                ReportPrinter.ApplyFormatting(_header, 0, 0)
                            End If

                            _linesOnPage = _linesOnPage + 1
                            _rowValues(1) = Math.Abs(_sectionCount2)

                            ' Format statistics
                            _rowValues(2) = ValueFormatter.FormatValue(_currentRow.ActualY, _model.Fmt(14))
                            _rowValues(3) = ValueFormatter.FormatValue(_currentRow.Pred.Residual, _model.Fmt(14))
                            _rowValues(4) = ValueFormatter.FormatValue(_currentRow.Pred.PredLimits.SE, _model.Fmt(11))
                            _rowValues(5) = ValueFormatter.FormatValue(_currentRow.Pred.PredLimits.Lower, _model.Fmt(14))
                            _rowValues(6) = ValueFormatter.FormatValue(_currentRow.Pred.PredLimits.Upper, _model.Fmt(14))

                            'Print this line of the table.
                            ReportPrinter.WriteRow(_rowValues(1), _sectionNumber, _rowValues(2), _sectionNumber, _rowValues(3), _sectionNumber, _rowValues(4), _sectionNumber, _rowValues(5), _sectionNumber, _rowValues(6), _sectionNumber, _header)
                        End If
                    Case 3
                        ' This layout applies the same row filter as layouts 1 and 2. It writes no
                        ' blank line after the title, and its fifth stop is 5.6 instead of 5.75.
                        If (_model.AllRows >= 1) Or (_currentRow.ActualY = -1.7E+308) Then

                            lineCount = lineCount + 1

                            If (lineCount > maxLines) Then Exit For

                            If _linesOnPage = 0 Then
                                _header.TitleRuler = _rulers(2)
                                ReportPrinter.WriteTitleBlock(_header)
                                ReportPrinter.ApplyTabStops(_rulers(1), _header)

                                ReportPrinter.ApplyFormatting(_header, 1, 1)
                                ReportPrinter.WriteSectionTitle(StringTable.GetString(1166338), 0, _header)

                                ReportPrinter.SetRulerSixTabStops(ruler3, 7L, 0.5, 2.0, 3.25, 4.5, 5.6, 7.0, 7.2, 0, 1, 1, 1, 1, 1, 1)
                                ReportPrinter.ApplyTabStops(ruler3, _header)

                                ReportPrinter.ApplyFormatting(_header, 1, 0)
                                ReportPrinter.WriteRow("", 0, "", 0, "", 0, "", 0, StringTable.GetString(100909), 0, _header)
                                ReportPrinter.WriteRow("", 0, StringTable.GetString(804620), 0, StringTable.GetString(844446), 0, "", 0, StringTable.GetString(804509), 0, _header)
                                ReportPrinter.WriteRow(StringTable.GetString(553675), 0, _model.Mdl.VLab(_model.YPos), 0, _model.Mdl.VLab(_model.YPos), 0, StringTable.GetString(57007), 0, StringTable.GetString(340974), 0, _header)
                                ReportPrinter.ApplyFormatting(_header, 0, 0)
                            End If

                            _linesOnPage = _linesOnPage + 1
                            _rowValues(1) = Math.Abs(_sectionCount2)

                            ' Format statistics
                            _rowValues(2) = ValueFormatter.FormatValue(_currentRow.ActualY, _model.Fmt(14))
                            _rowValues(3) = ValueFormatter.FormatValue(_currentRow.Pred.Residual, _model.Fmt(14))
                            _rowValues(4) = ValueFormatter.FormatValue(_currentRow.Pred.Residual, _model.Fmt(14))

                            If (_currentRow.Pred.Variance >= 0) Then
                                _rowValues(6) = ValueFormatter.FormatValue(Math.Sqrt(Math.Abs(_currentRow.Pred.Variance)), _model.Fmt(6))
                            End If

                            ' The percent error is |Residual / ActualY| × 100, so a residual of 2
                            ' on an actual of 40 prints 5. When ActualY is within Epsilon of zero
                            ' or either value equals -1.7E+308, column 5 stays empty because of
                            ' the ReDim.
                            If (Math.Abs(_currentRow.ActualY) > ReportSettings.Epsilon) And (_currentRow.ActualY <> -1.7E+308) And (_currentRow.Pred.Residual <> -1.7E+308) Then
                                _rowValues(5) = Math.Abs(_currentRow.Pred.Residual / _currentRow.ActualY) * 100
                                _rowValues(5) = ValueFormatter.FormatValue(_rowValues(5), _model.Fmt(7))
                            End If

                            'Print this line of the table.
                            ReportPrinter.WriteRow(_rowValues(1), _sectionNumber, _rowValues(2), _sectionNumber, _rowValues(3), _sectionNumber, _rowValues(4), _sectionNumber, _rowValues(5), _sectionNumber, _header)
                        End If
                    Case 4
                        ' And binds tighter than Or, so with AllRows 0 a row prints only when
                        ' |RStudent| exceeds 2 and RStudent is not -1.7E+308. For example, -2.5
                        ' prints and 1.9 is skipped.
                        If (_model.AllRows >= 1) Or (Math.Abs(_currentRow.Pred.RStudent) > 2) And (_currentRow.Pred.RStudent <> -1.7E+308) Then

                            lineCount = lineCount + 1

                            If (lineCount > maxLines) Then Exit For

                            If _linesOnPage = 0 Then
                                _header.TitleRuler = _rulers(2)
                                ReportPrinter.WriteTitleBlock(_header)
                                ReportPrinter.ApplyTabStops(_rulers(1), _header)

                                ReportPrinter.ApplyFormatting(_header, 1, 1)
                                ReportPrinter.WriteSectionTitle(StringTable.GetString(643262), 0, _header)
                                ReportPrinter.WriteBlankLine(_header)

                                ' The stops here are spaced one inch apart after 1.75, which
                                ' leaves room for the seven diagnostic columns.
                                ReportPrinter.SetRulerSixTabStops(ruler4, 7L, 0.5, 1.75, 2.75, 3.75, 4.75, 5.75, 6.75, 0, 1, 1, 1, 1, 1, 1)
                                ReportPrinter.ApplyTabStops(ruler4, _header)

                                ReportPrinter.ApplyFormatting(_header, 1, 0)
                                ' A four-cell line above the seven-column label row writes labels
                                ' over the second and fourth columns only.
                                ReportPrinter.WriteCells("", 0, StringTable.GetString(827985), 0, "", 0, StringTable.GetString(863917), 0, _header)
                                ReportPrinter.WriteRow(StringTable.GetString(553675), 0, StringTable.GetString(57007), 0, StringTable.GetString(644936), 0, StringTable.GetString(863924), 0, StringTable.GetString(645038), 0, StringTable.GetString(649221), 0, StringTable.GetString(644980), 0, _header)
                                ReportPrinter.ApplyFormatting(_header, 0, 0)
                            End If

                            _linesOnPage = _linesOnPage + 1
                            _rowValues(1) = Math.Abs(_sectionCount2)

                            ' Format statistics
                            _rowValues(2) = ValueFormatter.FormatValue(_currentRow.Pred.StdResidual, _model.Fmt(14))
                            _rowValues(3) = ValueFormatter.FormatValue(_currentRow.Pred.RStudent, _model.Fmt(14))
                            _rowValues(4) = ValueFormatter.FormatValue(_currentRow.Pred.Leverage, _model.Fmt(2))
                            _rowValues(5) = ValueFormatter.FormatValue(_currentRow.Pred.CooksD, _model.Fmt(2))
                            _rowValues(6) = ValueFormatter.FormatValue(_currentRow.Pred.DfFits, _model.Fmt(14))
                            _rowValues(7) = ValueFormatter.FormatValue(_currentRow.Pred.CovRatio, _model.Fmt(7))

                            'Print this line of the table.
                            ReportPrinter.WriteRow(_rowValues(1), _sectionNumber, _rowValues(2), _sectionNumber, _rowValues(3), _sectionNumber, _rowValues(4), _sectionNumber, _rowValues(5), _sectionNumber, _rowValues(6), _sectionNumber, _rowValues(7), _sectionNumber, _header)
                        End If
                    ' Layout 5 has no body here, so the loop runs through every observation and
                    ' computes predictions without printing a line.
                    Case 5
                End Select

                ' Zeroing the counter at the page limit, or after the final observation, makes the
                ' next qualifying row start with a fresh header block and leaves the counter at
                ' zero for the next call.
                If (ReportSettings.PageLayout.CurrentPage = ReportSettings.PageLayout.PageLimit) Or (_alphaIndex = _model.Nobs) Then _linesOnPage = 0

            Next

            ' This runs whether the loop finished or left early through Exit For, but not after
            ' the early Exit Sub on the size check.
            ReportPrinter.WriteSectionBreaks(_header)

        End Sub

    End Class

End Namespace
