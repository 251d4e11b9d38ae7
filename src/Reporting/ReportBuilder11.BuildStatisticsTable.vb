' Writes a per-observation table of regression results into the report, with the layout chosen by
' _frameKind. For each observation index from 1 to Nobs, A.RowUsed gives a row number,
' RegressionEngine2.ComputePrediction fills _currentRecord for that row, and the chosen layout
' formats its fields into _rowValues and passes them to ReportPrinter.WriteRow with the shared
' _header. A row printed while _lineCount is zero first writes the title block and column
' headings. The method reads class state set elsewhere (_regressionResult, _rulers, _panel,
' _sections, _sectionIndex) and changes shared state, including
' ReportSettings.PageLayout.OutputWidth and _regressionResult.DfBetasFlag.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder11

    ''' <summary>
    ''' Writes no table when the size guard fails, but the progress note at the top has already been
    ''' appended by then; otherwise the loop can still stop early at the row cap chosen from
    ''' AllRows.
    ''' </summary>
    Private Sub BuildStatisticsTable()
        ' A local ruler that SetRulerSixTabStops fills with column positions and ApplyTabStops
        ' then installs on _header; it is rebuilt each time headings are written.
        Dim n As ReportTypes.RulerType
        ' cnobs counts only rows that pass the current frame's filter, and lnobs is the cap on
        ' that count, so rows that are filtered out do not use up the cap.
        Dim cnobs, lnobs As Integer
        Dim notes As RichTextBox

        ' The notes box is read from the panel into a local, appended to, and assigned back
        ' through the panel property; the same three steps are used for the progress notes inside
        ' the loop.
        With _panel
            notes = .RichTextBox_Notes
            NoteWriter.AppendText(notes, StringTable.GetString(587485))
            .RichTextBox_Notes = notes
        End With

        ' Frame kind 5 is limited by Nobs times Rob.WCut rather than by Nobs alone, e.g. 200
        ' observations with WCut 3 gives 600, which is then compared with MaxRows.
        If _frameKind = 5 Then
            If _regressionResult.Nobs * _regressionResult.Rob.WCut > ReportSettings.MaxRows Then Exit Sub
        ElseIf _regressionResult.Nobs > ReportSettings.MaxRows Then
            Exit Sub
        End If
        ' The output width grows with the observation count, e.g. Nobs 120 gives 124; it is set
        ' before any row is written.
        ReportSettings.PageLayout.OutputWidth = 4 + _regressionResult.Nobs
        ' Starting at zero makes the first printed row write the title block and headings.
        _lineCount = 0
        ' Each handled frame kind registers its own pair of section codes with the section list
        ' before any rows are printed; any other value adds no entry.
        Select Case _frameKind
            Case 1
                ReportPrinter.AddSectionEntry(149, 95, _sectionIndex, _sections)

            Case 2
                ReportPrinter.AddSectionEntry(150, 96, _sectionIndex, _sections)

            Case 3
                ReportPrinter.AddSectionEntry(134, 103, _sectionIndex, _sections)

            Case 4
                ReportPrinter.AddSectionEntry(151, 106, _sectionIndex, _sections)

            Case 5
                ReportPrinter.AddSectionEntry(172, 172, _sectionIndex, _sections)
        End Select
        ' A zero flag is replaced with 2 on the shared result object, so later readers see 2; a
        ' nonzero value is kept.
        If _regressionResult.DfBetasFlag = 0 Then _regressionResult.DfBetasFlag = 2
        _header.FirstSectionTitle = 1
        cnobs = 0
        ' The cap counts printed rows, not observations, e.g. AllRows 2 with 300 observations
        ' stops after 50 rows pass the filter; 0 and 1 allow every observation, and any value
        ' above 3 allows 500.
        Select Case _regressionResult.AllRows
            Case 0, 1
                lnobs = _regressionResult.Nobs
            Case 2
                lnobs = 50
            Case 3
                lnobs = 100
            Case Else
                lnobs = 500
        End Select
        ' The counter is the field _columnIndex2, not a local, so other members of the class can
        ' see the current index and its value remains after the loop.
        For _columnIndex2 = 1 To _regressionResult.Nobs
            ' Every 100th observation yields to the message loop and appends a progress note built
            ' from two table strings, the current index and Nobs, so the window stays responsive
            ' during long tables.
            If _columnIndex2 Mod 100 = 0 Then
                ProgressReporter.DoEvents()
                With _panel
                    notes = .RichTextBox_Notes
                    NoteWriter.AppendText(notes, StringTable.GetString(906080) & _columnIndex2 & StringTable.GetString(325985) & _regressionResult.Nobs)
                    .RichTextBox_Notes = notes
                End With
            End If
            ' RowUsed maps the loop index to the stored row number, and ComputePrediction writes
            ' that row's values into the shared _currentRecord that the layouts below read.
            _columnOffset = _regressionResult.A.RowUsed(_columnIndex2)
            RegressionEngine2.ComputePrediction(_columnOffset, _currentRecord, _regressionResult)
            ' The array is recreated for every observation, so cells that a layout fills only on
            ' some rows (frame 3's columns 5 and 6) never show values from an earlier row.
            ReDim _rowValues(7)
            Select Case _frameKind
                Case 1
                    ' With AllRows at 0 only rows whose XValue equals -1.7E+308 are listed; any
                    ' AllRows of 1 or more lists every row up to the cap.
                    If _regressionResult.AllRows >= 1 Or _currentRecord.XValue = -1.7E+308 Then
                        cnobs = cnobs + 1
                        ' The count is raised before the test, so the row that would exceed the
                        ' cap leaves the loop unprinted; the blank line after the loop is still
                        ' written.
                        If cnobs > lnobs Then Exit For
                        ' Writes the title block with _rulers(2), the section title, and three
                        ' heading rows whose last two columns prefix the confidence level string.
                        If _lineCount = 0 Then
                            _header.TitleRuler = _rulers(2)
                            ReportPrinter.WriteTitleBlock(_header)
                            ReportPrinter.ApplyTabStops(_rulers(1), _header)
                            ReportPrinter.ApplyFormatting(_header, 1, 1)
                            ReportPrinter.WriteSectionTitle(StringTable.GetString(863587), 0, _header)
                            ReportPrinter.WriteBlankLine(_header)
                            ReportPrinter.SetRulerSixTabStops(n, 7L, 0.5, 1.75, 3.0, 4.25, 5.5, 6.75, 7.0, 0, 1, 1, 1, 1, 1, 1)
                            ReportPrinter.ApplyTabStops(n, _header)
                            ReportPrinter.ApplyFormatting(_header, 1, 0)
                            ReportPrinter.WriteRow("", 0, "", 0, "", 0, StringTable.GetString(128886), 0, (_regressionResult.ConfLevelStr & StringTable.GetString(912599)), 0, (_regressionResult.ConfLevelStr & StringTable.GetString(912614)), 0, _header)
                            ReportPrinter.WriteRow("", 0, StringTable.GetString(804620), 0, StringTable.GetString(568862), 0, StringTable.GetString(906141), 0, StringTable.GetString(847078), 0, StringTable.GetString(847078), 0, _header)
                            ReportPrinter.WriteRow(StringTable.GetString(553675),
                                0, _regressionResult.Mdl.VLab(_regressionResult.YPos), 0, _regressionResult.Mdl.VLab(_regressionResult.YPos), 0, StringTable.GetString(568862), 0, StringTable.GetString(797841), 0, StringTable.GetString(797841), 0, _header)

                            ReportPrinter.ApplyFormatting(_header, 0, 0)
                        End If
                        _lineCount = _lineCount + 1
                        ' The row number prints as its magnitude, so a negative entry from RowUsed
                        ' appears without its sign.
                        _rowValues(1) = Math.Abs(_columnOffset)
                        _rowValues(2) = ValueFormatter.FormatValue(_currentRecord.XValue, _regressionResult.Fmt(14))
                        _rowValues(3) = ValueFormatter.FormatValue(_currentRecord.Pred.Estimate, _regressionResult.Fmt(14))
                        _rowValues(4) = ValueFormatter.FormatValue(_currentRecord.Pred.MeanLimits.SE, _regressionResult.Fmt(11))
                        _rowValues(5) = ValueFormatter.FormatValue(_currentRecord.Pred.MeanLimits.Lower, _regressionResult.Fmt(14))
                        _rowValues(6) = ValueFormatter.FormatValue(_currentRecord.Pred.MeanLimits.Upper, _regressionResult.Fmt(14))
                        ReportPrinter.WriteRow(_rowValues(1), _zeroIndex, _rowValues(2), _zeroIndex, _rowValues(3), _zeroIndex, _rowValues(4), _zeroIndex, _rowValues(5), _zeroIndex, _rowValues(6), _zeroIndex, _header)

                    End If

                Case 2
                    ' Same filter and layout as frame 1, but the three right-hand columns come
                    ' from PredLimits instead of MeanLimits and the headings use different
                    ' strings.
                    If _regressionResult.AllRows >= 1 Or _currentRecord.XValue = -1.7E+308 Then
                        cnobs = cnobs + 1
                        If cnobs > lnobs Then Exit For
                        If _lineCount = 0 Then
                            _header.TitleRuler = _rulers(2)
                            ReportPrinter.WriteTitleBlock(_header)
                            ReportPrinter.ApplyTabStops(_rulers(1), _header)
                            ReportPrinter.ApplyFormatting(_header, 1, 1)
                            ReportPrinter.WriteSectionTitle(StringTable.GetString(863684), 0, _header)
                            ReportPrinter.WriteBlankLine(_header)
                            ReportPrinter.SetRulerSixTabStops(n, 7L, 0.5, 1.75, 3.0, 4.25, 5.5, 6.75, 7.0, 0, 1, 1, 1, 1, 1, 1)
                            ReportPrinter.ApplyTabStops(n, _header)
                            ReportPrinter.ApplyFormatting(_header, 1, 0)
                            ReportPrinter.WriteRow("", 0, "", 0, "", 0, StringTable.GetString(128886), 0, (_regressionResult.ConfLevelStr & StringTable.GetString(912599)), 0, (_regressionResult.ConfLevelStr & StringTable.GetString(912614)), 0, _header)
                            ReportPrinter.WriteRow("", 0, StringTable.GetString(804620), 0, StringTable.GetString(568862), 0, StringTable.GetString(906141), 0, StringTable.GetString(906158), 0, StringTable.GetString(906158), 0, _header)
                            ReportPrinter.WriteRow(StringTable.GetString(553675),
                                0, _regressionResult.Mdl.VLab(_regressionResult.YPos), 0, _regressionResult.Mdl.VLab(_regressionResult.YPos), 0, StringTable.GetString(568862), 0, StringTable.GetString(863793), 0, StringTable.GetString(863793), 0, _header)

                            ReportPrinter.ApplyFormatting(_header, 0, 0)
                        End If
                        _lineCount = _lineCount + 1
                        _rowValues(1) = Math.Abs(_columnOffset)
                        _rowValues(2) = ValueFormatter.FormatValue(_currentRecord.XValue, _regressionResult.Fmt(14))
                        _rowValues(3) = ValueFormatter.FormatValue(_currentRecord.Pred.Estimate, _regressionResult.Fmt(14))
                        _rowValues(4) = ValueFormatter.FormatValue(_currentRecord.Pred.PredLimits.SE, _regressionResult.Fmt(11))
                        _rowValues(5) = ValueFormatter.FormatValue(_currentRecord.Pred.PredLimits.Lower, _regressionResult.Fmt(14))
                        _rowValues(6) = ValueFormatter.FormatValue(_currentRecord.Pred.PredLimits.Upper, _regressionResult.Fmt(14))
                        ReportPrinter.WriteRow(_rowValues(1), _zeroIndex, _rowValues(2), _zeroIndex, _rowValues(3), _zeroIndex, _rowValues(4), _zeroIndex, _rowValues(5), _zeroIndex, _rowValues(6), _zeroIndex, _header)

                    End If

                Case 3
                    ' Frame 3 lists the residual beside the estimate, with a percentage column and
                    ' a square-root-of-variance column that may stay blank.
                    If _regressionResult.AllRows >= 1 Or _currentRecord.XValue = -1.7E+308 Then
                        cnobs = cnobs + 1
                        If cnobs > lnobs Then Exit For
                        If _lineCount = 0 Then
                            _header.TitleRuler = _rulers(2)
                            ReportPrinter.WriteTitleBlock(_header)
                            ReportPrinter.ApplyTabStops(_rulers(1), _header)
                            ReportPrinter.ApplyFormatting(_header, 1, 1)
                            ' Unlike the other frames, no blank line is written between the
                            ' section title and the column headings here.
                            ReportPrinter.WriteSectionTitle(StringTable.GetString(587485), 0, _header)
                            ReportPrinter.SetRulerSixTabStops(n, 7L, 0.5, 1.75, 3.0, 4.25, 5.5, 6.75, 7.0, 0, 1, 1, 1, 1, 1, 1)
                            ReportPrinter.ApplyTabStops(n, _header)
                            ReportPrinter.ApplyFormatting(_header, 1, 0)
                            ReportPrinter.WriteRow("", 0, "", 0, "", 0, "", 0, StringTable.GetString(100909), 0, StringTable.GetString(841802), 0, _header)
                            ReportPrinter.WriteRow("", 0, StringTable.GetString(804620), 0, StringTable.GetString(568862), 0, "", 0, StringTable.GetString(804509), 0, StringTable.GetString(906181), 0, _header)
                            ReportPrinter.WriteRow(StringTable.GetString(553675),
                                0, _regressionResult.Mdl.VLab(_regressionResult.YPos), 0, _regressionResult.Mdl.VLab(_regressionResult.YPos), 0, StringTable.GetString(57007), 0, StringTable.GetString(340974), 0, StringTable.GetString(906196), 0, _header)

                            ReportPrinter.ApplyFormatting(_header, 0, 0)
                        End If
                        _lineCount = _lineCount + 1
                        _rowValues(1) = Math.Abs(_columnOffset)
                        _rowValues(2) = ValueFormatter.FormatValue(_currentRecord.XValue, _regressionResult.Fmt(14))
                        _rowValues(3) = ValueFormatter.FormatValue(_currentRecord.Pred.Estimate, _regressionResult.Fmt(14))
                        _rowValues(4) = ValueFormatter.FormatValue(_currentRecord.Pred.Residual, _regressionResult.Fmt(14))
                        ' A negative variance leaves column 6 empty instead of taking the root of
                        ' a negative number.
                        If _currentRecord.Pred.Variance >= 0.0 Then
                            _rowValues(6) = ValueFormatter.FormatValue(Math.Sqrt(Math.Abs(_currentRecord.Pred.Variance)), _regressionResult.Fmt(6))
                        End If
                        ' The percentage is skipped when XValue is within Epsilon of zero, to
                        ' avoid dividing by it, or when XValue or the residual equals -1.7E+308.
                        If Math.Abs(_currentRecord.XValue) > ReportSettings.Epsilon And _currentRecord.XValue <> -1.7E+308 And _currentRecord.Pred.Residual <> -1.7E+308 Then
                            ' The absolute residual is taken as a percentage of XValue, e.g.
                            ' residual -2 with XValue 40 gives 5, which is then formatted with
                            ' Fmt(7).
                            _rowValues(5) = Math.Abs(_currentRecord.Pred.Residual / _currentRecord.XValue) * 100.0
                            _rowValues(5) = ValueFormatter.FormatValue(_rowValues(5), _regressionResult.Fmt(7))
                        End If
                        ReportPrinter.WriteRow(_rowValues(1), _zeroIndex, _rowValues(2), _zeroIndex, _rowValues(3), _zeroIndex, _rowValues(4), _zeroIndex, _rowValues(5), _zeroIndex, _rowValues(6), _zeroIndex, _header)

                    End If

                Case 4
                    ' And binds tighter than Or, so rows print when AllRows is at least 1, or when
                    ' the studentized residual exceeds 2 in magnitude and is not -1.7E+308; e.g.
                    ' -2.5 qualifies but 1.9 does not.
                    If _regressionResult.AllRows >= 1 Or Math.Abs(_currentRecord.Pred.StudentizedResidual) > 2.0 And _currentRecord.Pred.StudentizedResidual <> -1.7E+308 Then
                        cnobs = cnobs + 1
                        If cnobs > lnobs Then Exit For
                        If _lineCount = 0 Then
                            _header.TitleRuler = _rulers(2)
                            ReportPrinter.WriteTitleBlock(_header)
                            ReportPrinter.ApplyTabStops(_rulers(1), _header)
                            ReportPrinter.ApplyFormatting(_header, 1, 1)
                            ReportPrinter.WriteSectionTitle(StringTable.GetString(643262), 0, _header)
                            ReportPrinter.WriteBlankLine(_header)
                            ' This frame uses seven columns with narrower tab stops and WriteRow,
                            ' while frames 1 to 3 use six columns through WriteRow.
                            ReportPrinter.SetRulerSixTabStops(n, 7L, 0.5, 1.75, 2.75, 3.75, 4.75, 5.75, 6.75, 0, 1, 1, 1, 1, 1, 1)
                            ReportPrinter.ApplyTabStops(n, _header)
                            ReportPrinter.ApplyFormatting(_header, 1, 0)
                            ' The first heading line writes only four cells through WriteCells;
                            ' the full seven-column heading follows on the next line.
                            ReportPrinter.WriteCells("", 0, StringTable.GetString(827985), 0, "", 0, StringTable.GetString(863917), 0, _header)
                            ReportPrinter.WriteRow(StringTable.GetString(553675),
                                0, StringTable.GetString(57007), 0, StringTable.GetString(644936), 0, StringTable.GetString(863924), 0, StringTable.GetString(645038), 0, StringTable.GetString(649221), 0, StringTable.GetString(644980), 0, _header)
                            ReportPrinter.ApplyFormatting(_header, 0, 0)
                        End If
                        _lineCount = _lineCount + 1
                        _rowValues(1) = Math.Abs(_columnOffset)
                        ' This layout shows Fitted rather than XValue, and its four diagnostic
                        ' columns each use their own Fmt entry.
                        _rowValues(2) = ValueFormatter.FormatValue(_currentRecord.Pred.Fitted, _regressionResult.Fmt(14))
                        _rowValues(3) = ValueFormatter.FormatValue(_currentRecord.Pred.StudentizedResidual, _regressionResult.Fmt(14))
                        _rowValues(4) = ValueFormatter.FormatValue(_currentRecord.Pred.Diagnostic1, _regressionResult.Fmt(2))
                        _rowValues(5) = ValueFormatter.FormatValue(_currentRecord.Pred.Diagnostic2, _regressionResult.Fmt(2))
                        _rowValues(6) = ValueFormatter.FormatValue(_currentRecord.Pred.Diagnostic3, _regressionResult.Fmt(14))
                        _rowValues(7) = ValueFormatter.FormatValue(_currentRecord.Pred.Diagnostic4, _regressionResult.Fmt(7))
                        ReportPrinter.WriteRow(_rowValues(1), _zeroIndex, _rowValues(2), _zeroIndex, _rowValues(3), _zeroIndex, _rowValues(4), _zeroIndex, _rowValues(5), _zeroIndex, _rowValues(6), _zeroIndex, _rowValues(7), _zeroIndex, _header)

                    End If

                ' Frame kind 5 prints no rows here; the loop still computes each prediction and
                ' shows progress.
                Case 5

            End Select
            ' On the last observation, or whenever the current page equals the page limit, the
            ' count is reset, so the next row printed, in this call or the next, writes the title
            ' block and headings again.
            If ReportSettings.PageLayout.CurrentPage = ReportSettings.PageLayout.PageLimit Or _columnIndex2 = _regressionResult.Nobs Then
                _lineCount = 0
            End If
        Next
        ' Runs after every loop exit, including an Exit For at the row cap, so a table that is cut
        ' short is still followed by a blank line.
        ReportPrinter.WriteBlankLine(_header)
    End Sub
End Class
End Namespace
